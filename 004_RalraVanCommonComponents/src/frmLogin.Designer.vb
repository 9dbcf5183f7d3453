<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogin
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLogin))
        Dim EditorButtonImageOptions1 As DevExpress.XtraEditors.Controls.EditorButtonImageOptions = New DevExpress.XtraEditors.Controls.EditorButtonImageOptions()
        Dim SerializableAppearanceObject1 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject2 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject3 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject4 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Me.txtUsername = New DevExpress.XtraEditors.TextEdit()
        Me.btnOK = New DevExpress.XtraEditors.SimpleButton()
        Me.imgList_Flags = New System.Windows.Forms.ImageList(Me.components)
        Me.cboDatabases = New DevExpress.XtraEditors.LookUpEdit()
        Me.txtPassword = New DevExpress.XtraEditors.TextEdit()
        Me.picAppLogo = New System.Windows.Forms.PictureBox()
        Me.lblAssemblyVersion = New DevExpress.XtraEditors.LabelControl()
        Me.imgList_SelectedFlags = New System.Windows.Forms.ImageList(Me.components)
        Me.NavBarControl1 = New DevExpress.XtraNavBar.NavBarControl()
        Me.NavBarGroup1 = New DevExpress.XtraNavBar.NavBarGroup()
        Me.NavBarItem5 = New DevExpress.XtraNavBar.NavBarItem()
        Me.NavBarItem6 = New DevExpress.XtraNavBar.NavBarItem()
        Me.NavBarItem7 = New DevExpress.XtraNavBar.NavBarItem()
        Me.NavBarItem8 = New DevExpress.XtraNavBar.NavBarItem()
        Me.NavBarItem1 = New DevExpress.XtraNavBar.NavBarItem()
        Me.NavBarItem2 = New DevExpress.XtraNavBar.NavBarItem()
        Me.NavBarItem3 = New DevExpress.XtraNavBar.NavBarItem()
        Me.NavBarItem4 = New DevExpress.XtraNavBar.NavBarItem()
        Me.lblNomeCliente = New DevExpress.XtraEditors.LabelControl()
        Me.lblVersionNr = New DevExpress.XtraEditors.LabelControl()
        Me.lblNomeClienteVal = New DevExpress.XtraEditors.LabelControl()
        Me.lblPartnershipCert = New DevExpress.XtraEditors.LabelControl()
        Me.lblPlaceholderUtilizador = New DevExpress.XtraEditors.LabelControl()
        Me.lblPlaceholderPassword = New DevExpress.XtraEditors.LabelControl()
        Me.picCustomerLogo = New System.Windows.Forms.PictureBox()
        Me.lblWebsite = New DevExpress.XtraEditors.LabelControl()
        Me.lblTELRAREN = New DevExpress.XtraEditors.LabelControl()
        Me.lblHelp = New DevExpress.XtraEditors.LabelControl()
        Me.labelDownloadCrystal = New DevExpress.XtraEditors.LabelControl()
        Me.txtLogoLanletia = New System.Windows.Forms.PictureBox()
        CType(Me.txtUsername.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboDatabases.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPassword.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picAppLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NavBarControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picCustomerLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLogoLanletia, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtUsername
        '
        Me.txtUsername.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtUsername, "txtUsername")
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.txtUsername.Properties.Appearance.Font = CType(resources.GetObject("txtUsername.Properties.Appearance.Font"), System.Drawing.Font)
        Me.txtUsername.Properties.Appearance.ForeColor = System.Drawing.Color.White
        Me.txtUsername.Properties.Appearance.Options.UseBackColor = True
        Me.txtUsername.Properties.Appearance.Options.UseFont = True
        Me.txtUsername.Properties.Appearance.Options.UseForeColor = True
        Me.txtUsername.Properties.AppearanceFocused.BackColor = System.Drawing.Color.LightSteelBlue
        Me.txtUsername.Properties.AppearanceFocused.BackColor2 = CType(resources.GetObject("txtUsername.Properties.AppearanceFocused.BackColor2"), System.Drawing.Color)
        Me.txtUsername.Properties.AppearanceFocused.BorderColor = System.Drawing.Color.White
        Me.txtUsername.Properties.AppearanceFocused.ForeColor = System.Drawing.Color.MidnightBlue
        Me.txtUsername.Properties.AppearanceFocused.Options.UseBackColor = True
        Me.txtUsername.Properties.AppearanceFocused.Options.UseBorderColor = True
        Me.txtUsername.Properties.AppearanceFocused.Options.UseForeColor = True
        Me.txtUsername.Properties.AutoHeight = CType(resources.GetObject("txtUsername.Properties.AutoHeight"), Boolean)
        Me.txtUsername.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.UltraFlat
        Me.txtUsername.Properties.LookAndFeel.SkinName = "Visual Studio 2013 Light"
        Me.txtUsername.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.txtUsername.Properties.NullValuePrompt = resources.GetString("txtUsername.Properties.NullValuePrompt")
        Me.txtUsername.Properties.NullValuePromptShowForEmptyValue = CType(resources.GetObject("txtUsername.Properties.NullValuePromptShowForEmptyValue"), Boolean)
        Me.txtUsername.Properties.ShowNullValuePromptWhenFocused = True
        Me.txtUsername.Properties.UseReadOnlyAppearance = False
        '
        'btnOK
        '
        Me.btnOK.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.btnOK.Appearance.BackColor2 = CType(resources.GetObject("btnOK.Appearance.BackColor2"), System.Drawing.Color)
        Me.btnOK.Appearance.BorderColor = System.Drawing.Color.Transparent
        Me.btnOK.Appearance.ForeColor = System.Drawing.Color.Transparent
        Me.btnOK.Appearance.Options.UseBackColor = True
        Me.btnOK.Appearance.Options.UseBorderColor = True
        Me.btnOK.Appearance.Options.UseForeColor = True
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.UltraFlat
        Me.btnOK.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnOK.ImageOptions.Image = CType(resources.GetObject("btnOK.ImageOptions.Image"), System.Drawing.Image)
        Me.btnOK.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnOK.LookAndFeel.SkinName = "Seven Classic"
        Me.btnOK.LookAndFeel.UseDefaultLookAndFeel = False
        Me.btnOK.Name = "btnOK"
        Me.btnOK.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        '
        'imgList_Flags
        '
        Me.imgList_Flags.ImageStream = CType(resources.GetObject("imgList_Flags.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgList_Flags.TransparentColor = System.Drawing.Color.White
        Me.imgList_Flags.Images.SetKeyName(0, "pt-PT_24_1.png")
        Me.imgList_Flags.Images.SetKeyName(1, "es-ES_24_1.png")
        Me.imgList_Flags.Images.SetKeyName(2, "en-UK_24_1.png")
        Me.imgList_Flags.Images.SetKeyName(3, "pt-BR_24_1.png")
        Me.imgList_Flags.Images.SetKeyName(4, "pt-PT_1_24.png")
        Me.imgList_Flags.Images.SetKeyName(5, "es-ES_1_24.png")
        Me.imgList_Flags.Images.SetKeyName(6, "en-UK_1_24.png")
        Me.imgList_Flags.Images.SetKeyName(7, "pt-BR_1_24.png")
        '
        'cboDatabases
        '
        Me.cboDatabases.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.cboDatabases, "cboDatabases")
        Me.cboDatabases.Name = "cboDatabases"
        Me.cboDatabases.Properties.AllowFocused = False
        Me.cboDatabases.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.cboDatabases.Properties.Appearance.BorderColor = System.Drawing.Color.Transparent
        Me.cboDatabases.Properties.Appearance.Font = CType(resources.GetObject("cboDatabases.Properties.Appearance.Font"), System.Drawing.Font)
        Me.cboDatabases.Properties.Appearance.ForeColor = System.Drawing.Color.White
        Me.cboDatabases.Properties.Appearance.Options.UseBackColor = True
        Me.cboDatabases.Properties.Appearance.Options.UseBorderColor = True
        Me.cboDatabases.Properties.Appearance.Options.UseFont = True
        Me.cboDatabases.Properties.Appearance.Options.UseForeColor = True
        Me.cboDatabases.Properties.AppearanceDropDown.BorderColor = System.Drawing.Color.Transparent
        Me.cboDatabases.Properties.AppearanceDropDown.Font = CType(resources.GetObject("cboDatabases.Properties.AppearanceDropDown.Font"), System.Drawing.Font)
        Me.cboDatabases.Properties.AppearanceDropDown.Options.UseBorderColor = True
        Me.cboDatabases.Properties.AppearanceDropDown.Options.UseFont = True
        Me.cboDatabases.Properties.AppearanceFocused.BorderColor = System.Drawing.Color.Transparent
        Me.cboDatabases.Properties.AppearanceFocused.Options.UseBorderColor = True
        Me.cboDatabases.Properties.AppearanceReadOnly.BorderColor = System.Drawing.Color.Transparent
        Me.cboDatabases.Properties.AppearanceReadOnly.Options.UseBorderColor = True
        Me.cboDatabases.Properties.AutoHeight = CType(resources.GetObject("cboDatabases.Properties.AutoHeight"), Boolean)
        Me.cboDatabases.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.UltraFlat
        EditorButtonImageOptions1.EnableTransparency = False
        SerializableAppearanceObject1.BackColor = System.Drawing.Color.Transparent
        SerializableAppearanceObject1.BorderColor = System.Drawing.Color.Transparent
        SerializableAppearanceObject1.ForeColor = System.Drawing.Color.SteelBlue
        SerializableAppearanceObject1.Options.UseBackColor = True
        SerializableAppearanceObject1.Options.UseBorderColor = True
        SerializableAppearanceObject1.Options.UseForeColor = True
        SerializableAppearanceObject2.BackColor = System.Drawing.Color.Transparent
        SerializableAppearanceObject2.BorderColor = System.Drawing.Color.Transparent
        SerializableAppearanceObject2.ForeColor = System.Drawing.Color.SteelBlue
        SerializableAppearanceObject2.Options.UseBackColor = True
        SerializableAppearanceObject2.Options.UseBorderColor = True
        SerializableAppearanceObject2.Options.UseForeColor = True
        SerializableAppearanceObject3.BackColor = System.Drawing.Color.Transparent
        SerializableAppearanceObject3.BorderColor = System.Drawing.Color.Transparent
        SerializableAppearanceObject3.ForeColor = System.Drawing.Color.SteelBlue
        SerializableAppearanceObject3.Options.UseBackColor = True
        SerializableAppearanceObject3.Options.UseBorderColor = True
        SerializableAppearanceObject3.Options.UseForeColor = True
        SerializableAppearanceObject4.BackColor = System.Drawing.Color.Transparent
        SerializableAppearanceObject4.BorderColor = System.Drawing.Color.Transparent
        SerializableAppearanceObject4.ForeColor = System.Drawing.Color.SteelBlue
        SerializableAppearanceObject4.Options.UseBackColor = True
        SerializableAppearanceObject4.Options.UseBorderColor = True
        SerializableAppearanceObject4.Options.UseForeColor = True
        Me.cboDatabases.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("cboDatabases.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines), resources.GetString("cboDatabases.Properties.Buttons1"), CType(resources.GetObject("cboDatabases.Properties.Buttons2"), Integer), CType(resources.GetObject("cboDatabases.Properties.Buttons3"), Boolean), CType(resources.GetObject("cboDatabases.Properties.Buttons4"), Boolean), CType(resources.GetObject("cboDatabases.Properties.Buttons5"), Boolean), EditorButtonImageOptions1, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject1, SerializableAppearanceObject2, SerializableAppearanceObject3, SerializableAppearanceObject4, resources.GetString("cboDatabases.Properties.Buttons6"), CType(resources.GetString("cboDatabases.Properties.Buttons7"), Object), CType(resources.GetObject("cboDatabases.Properties.Buttons8"), DevExpress.Utils.SuperToolTip), CType(resources.GetObject("cboDatabases.Properties.Buttons9"), DevExpress.Utils.ToolTipAnchor))})
        Me.cboDatabases.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo(resources.GetString("cboDatabases.Properties.Columns"), resources.GetString("cboDatabases.Properties.Columns1"), CType(resources.GetObject("cboDatabases.Properties.Columns2"), Integer), CType(resources.GetObject("cboDatabases.Properties.Columns3"), DevExpress.Utils.FormatType), resources.GetString("cboDatabases.Properties.Columns4"), CType(resources.GetObject("cboDatabases.Properties.Columns5"), Boolean), CType(resources.GetObject("cboDatabases.Properties.Columns6"), DevExpress.Utils.HorzAlignment), CType(resources.GetObject("cboDatabases.Properties.Columns7"), DevExpress.Data.ColumnSortOrder), CType(resources.GetObject("cboDatabases.Properties.Columns8"), DevExpress.Utils.DefaultBoolean))})
        Me.cboDatabases.Properties.DisplayMember = "Descricao"
        Me.cboDatabases.Properties.DropDownItemHeight = 30
        Me.cboDatabases.Properties.DropDownRows = 5
        Me.cboDatabases.Properties.HighlightedItemStyle = DevExpress.XtraEditors.HighlightStyle.Standard
        Me.cboDatabases.Properties.ShowFooter = False
        Me.cboDatabases.Properties.ShowHeader = False
        Me.cboDatabases.Properties.ShowLines = False
        Me.cboDatabases.Properties.ShowPopupShadow = False
        Me.cboDatabases.Properties.ValueMember = "Descricao"
        '
        'txtPassword
        '
        Me.txtPassword.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.txtPassword.Properties.Appearance.Font = CType(resources.GetObject("txtPassword.Properties.Appearance.Font"), System.Drawing.Font)
        Me.txtPassword.Properties.Appearance.ForeColor = System.Drawing.Color.White
        Me.txtPassword.Properties.Appearance.Options.UseBackColor = True
        Me.txtPassword.Properties.Appearance.Options.UseFont = True
        Me.txtPassword.Properties.Appearance.Options.UseForeColor = True
        Me.txtPassword.Properties.AppearanceFocused.BackColor = System.Drawing.Color.LightSteelBlue
        Me.txtPassword.Properties.AppearanceFocused.BackColor2 = CType(resources.GetObject("txtPassword.Properties.AppearanceFocused.BackColor2"), System.Drawing.Color)
        Me.txtPassword.Properties.AppearanceFocused.BorderColor = System.Drawing.Color.White
        Me.txtPassword.Properties.AppearanceFocused.ForeColor = System.Drawing.Color.MidnightBlue
        Me.txtPassword.Properties.AppearanceFocused.Options.UseBackColor = True
        Me.txtPassword.Properties.AppearanceFocused.Options.UseBorderColor = True
        Me.txtPassword.Properties.AppearanceFocused.Options.UseForeColor = True
        Me.txtPassword.Properties.AutoHeight = CType(resources.GetObject("txtPassword.Properties.AutoHeight"), Boolean)
        Me.txtPassword.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.UltraFlat
        Me.txtPassword.Properties.LookAndFeel.SkinName = "Visual Studio 2013 Light"
        Me.txtPassword.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.txtPassword.Properties.NullValuePrompt = resources.GetString("txtPassword.Properties.NullValuePrompt")
        Me.txtPassword.Properties.NullValuePromptShowForEmptyValue = CType(resources.GetObject("txtPassword.Properties.NullValuePromptShowForEmptyValue"), Boolean)
        Me.txtPassword.Properties.ShowNullValuePromptWhenFocused = True
        Me.txtPassword.Properties.UseReadOnlyAppearance = False
        Me.txtPassword.Properties.UseSystemPasswordChar = True
        '
        'picAppLogo
        '
        Me.picAppLogo.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.picAppLogo, "picAppLogo")
        Me.picAppLogo.Name = "picAppLogo"
        Me.picAppLogo.TabStop = False
        '
        'lblAssemblyVersion
        '
        Me.lblAssemblyVersion.Appearance.ForeColor = System.Drawing.Color.White
        Me.lblAssemblyVersion.Appearance.Options.UseForeColor = True
        resources.ApplyResources(Me.lblAssemblyVersion, "lblAssemblyVersion")
        Me.lblAssemblyVersion.Name = "lblAssemblyVersion"
        '
        'imgList_SelectedFlags
        '
        Me.imgList_SelectedFlags.ImageStream = CType(resources.GetObject("imgList_SelectedFlags.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgList_SelectedFlags.TransparentColor = System.Drawing.Color.Transparent
        Me.imgList_SelectedFlags.Images.SetKeyName(0, "pt-PT_24.png")
        Me.imgList_SelectedFlags.Images.SetKeyName(1, "es-ES_24.png")
        Me.imgList_SelectedFlags.Images.SetKeyName(2, "en-UK_24.png")
        Me.imgList_SelectedFlags.Images.SetKeyName(3, "pt-BR_24.png")
        '
        'NavBarControl1
        '
        Me.NavBarControl1.ActiveGroup = Me.NavBarGroup1
        Me.NavBarControl1.Appearance.Background.BackColor = System.Drawing.Color.Transparent
        Me.NavBarControl1.Appearance.Background.BackColor2 = CType(resources.GetObject("NavBarControl1.Appearance.Background.BackColor2"), System.Drawing.Color)
        Me.NavBarControl1.Appearance.Background.BorderColor = System.Drawing.Color.Transparent
        Me.NavBarControl1.Appearance.Background.Options.UseBackColor = True
        Me.NavBarControl1.Appearance.Background.Options.UseBorderColor = True
        Me.NavBarControl1.Appearance.GroupHeader.BackColor = System.Drawing.Color.Transparent
        Me.NavBarControl1.Appearance.GroupHeader.BackColor2 = CType(resources.GetObject("NavBarControl1.Appearance.GroupHeader.BackColor2"), System.Drawing.Color)
        Me.NavBarControl1.Appearance.GroupHeader.BorderColor = System.Drawing.Color.Transparent
        Me.NavBarControl1.Appearance.GroupHeader.ForeColor = System.Drawing.Color.Transparent
        Me.NavBarControl1.Appearance.GroupHeader.Options.UseBackColor = True
        Me.NavBarControl1.Appearance.GroupHeader.Options.UseBorderColor = True
        Me.NavBarControl1.Appearance.GroupHeader.Options.UseForeColor = True
        Me.NavBarControl1.Appearance.GroupHeaderActive.BackColor = System.Drawing.Color.Transparent
        Me.NavBarControl1.Appearance.GroupHeaderActive.BackColor2 = CType(resources.GetObject("NavBarControl1.Appearance.GroupHeaderActive.BackColor2"), System.Drawing.Color)
        Me.NavBarControl1.Appearance.GroupHeaderActive.BorderColor = System.Drawing.Color.Transparent
        Me.NavBarControl1.Appearance.GroupHeaderActive.ForeColor = System.Drawing.Color.Transparent
        Me.NavBarControl1.Appearance.GroupHeaderActive.Options.UseBackColor = True
        Me.NavBarControl1.Appearance.GroupHeaderActive.Options.UseBorderColor = True
        Me.NavBarControl1.Appearance.GroupHeaderActive.Options.UseForeColor = True
        Me.NavBarControl1.Appearance.Hint.BackColor = System.Drawing.Color.Transparent
        Me.NavBarControl1.Appearance.Hint.BackColor2 = CType(resources.GetObject("NavBarControl1.Appearance.Hint.BackColor2"), System.Drawing.Color)
        Me.NavBarControl1.Appearance.Hint.BorderColor = System.Drawing.Color.Transparent
        Me.NavBarControl1.Appearance.Hint.ForeColor = System.Drawing.Color.Transparent
        Me.NavBarControl1.Appearance.Hint.Options.UseBackColor = True
        Me.NavBarControl1.Appearance.Hint.Options.UseBorderColor = True
        Me.NavBarControl1.Appearance.Hint.Options.UseForeColor = True
        Me.NavBarControl1.Appearance.NavigationPaneHeader.BackColor = System.Drawing.Color.Transparent
        Me.NavBarControl1.Appearance.NavigationPaneHeader.BackColor2 = CType(resources.GetObject("NavBarControl1.Appearance.NavigationPaneHeader.BackColor2"), System.Drawing.Color)
        Me.NavBarControl1.Appearance.NavigationPaneHeader.BorderColor = System.Drawing.Color.Transparent
        Me.NavBarControl1.Appearance.NavigationPaneHeader.ForeColor = System.Drawing.Color.Transparent
        Me.NavBarControl1.Appearance.NavigationPaneHeader.Options.UseBackColor = True
        Me.NavBarControl1.Appearance.NavigationPaneHeader.Options.UseBorderColor = True
        Me.NavBarControl1.Appearance.NavigationPaneHeader.Options.UseForeColor = True
        Me.NavBarControl1.BackColor = System.Drawing.Color.Transparent
        Me.NavBarControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.UltraFlat
        Me.NavBarControl1.ExplorerBarShowGroupButtons = False
        Me.NavBarControl1.ForeColor = System.Drawing.Color.White
        Me.NavBarControl1.Groups.AddRange(New DevExpress.XtraNavBar.NavBarGroup() {Me.NavBarGroup1})
        Me.NavBarControl1.HideGroupCaptions = True
        Me.NavBarControl1.Items.AddRange(New DevExpress.XtraNavBar.NavBarItem() {Me.NavBarItem1, Me.NavBarItem2, Me.NavBarItem3, Me.NavBarItem4, Me.NavBarItem5, Me.NavBarItem6, Me.NavBarItem7, Me.NavBarItem8})
        Me.NavBarControl1.LargeImages = Me.imgList_Flags
        Me.NavBarControl1.LinkSelectionMode = DevExpress.XtraNavBar.LinkSelectionModeType.OneInGroup
        resources.ApplyResources(Me.NavBarControl1, "NavBarControl1")
        Me.NavBarControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.NavBarControl1.Name = "NavBarControl1"
        Me.NavBarControl1.OptionsNavPane.ExpandedWidth = CType(resources.GetObject("resource.ExpandedWidth"), Integer)
        Me.NavBarControl1.OptionsNavPane.ShowExpandButton = False
        Me.NavBarControl1.OptionsNavPane.ShowOverflowButton = False
        Me.NavBarControl1.OptionsNavPane.ShowOverflowPanel = False
        Me.NavBarControl1.OptionsNavPane.ShowSplitter = False
        Me.NavBarControl1.PaintStyleKind = DevExpress.XtraNavBar.NavBarViewKind.ExplorerBar
        Me.NavBarControl1.ShowGroupHint = False
        Me.NavBarControl1.SkinExplorerBarViewScrollStyle = DevExpress.XtraNavBar.SkinExplorerBarViewScrollStyle.Button
        Me.NavBarControl1.View = New DevExpress.XtraNavBar.ViewInfo.UltraFlatExplorerBarViewInfoRegistrator()
        '
        'NavBarGroup1
        '
        Me.NavBarGroup1.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.NavBarGroup1.Appearance.BackColor2 = CType(resources.GetObject("NavBarGroup1.Appearance.BackColor2"), System.Drawing.Color)
        Me.NavBarGroup1.Appearance.BorderColor = System.Drawing.Color.Transparent
        Me.NavBarGroup1.Appearance.Options.UseBackColor = True
        Me.NavBarGroup1.Appearance.Options.UseBorderColor = True
        Me.NavBarGroup1.AppearanceBackground.BackColor = System.Drawing.Color.Transparent
        Me.NavBarGroup1.AppearanceBackground.BackColor2 = CType(resources.GetObject("NavBarGroup1.AppearanceBackground.BackColor2"), System.Drawing.Color)
        Me.NavBarGroup1.AppearanceBackground.BorderColor = System.Drawing.Color.Transparent
        Me.NavBarGroup1.AppearanceBackground.Options.UseBackColor = True
        Me.NavBarGroup1.AppearanceBackground.Options.UseBorderColor = True
        resources.ApplyResources(Me.NavBarGroup1, "NavBarGroup1")
        Me.NavBarGroup1.Expanded = True
        Me.NavBarGroup1.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.LargeIconsList
        Me.NavBarGroup1.ItemLinks.AddRange(New DevExpress.XtraNavBar.NavBarItemLink() {New DevExpress.XtraNavBar.NavBarItemLink(Me.NavBarItem5), New DevExpress.XtraNavBar.NavBarItemLink(Me.NavBarItem6), New DevExpress.XtraNavBar.NavBarItemLink(Me.NavBarItem7), New DevExpress.XtraNavBar.NavBarItemLink(Me.NavBarItem8)})
        Me.NavBarGroup1.Name = "NavBarGroup1"
        Me.NavBarGroup1.NavigationPaneVisible = False
        Me.NavBarGroup1.SelectedLinkIndex = 3
        Me.NavBarGroup1.Tag = "pt-BR"
        '
        'NavBarItem5
        '
        resources.ApplyResources(Me.NavBarItem5, "NavBarItem5")
        Me.NavBarItem5.ImageOptions.LargeImageIndex = 0
        Me.NavBarItem5.Name = "NavBarItem5"
        '
        'NavBarItem6
        '
        resources.ApplyResources(Me.NavBarItem6, "NavBarItem6")
        Me.NavBarItem6.ImageOptions.LargeImageIndex = 1
        Me.NavBarItem6.Name = "NavBarItem6"
        '
        'NavBarItem7
        '
        resources.ApplyResources(Me.NavBarItem7, "NavBarItem7")
        Me.NavBarItem7.ImageOptions.LargeImageIndex = 2
        Me.NavBarItem7.Name = "NavBarItem7"
        '
        'NavBarItem8
        '
        resources.ApplyResources(Me.NavBarItem8, "NavBarItem8")
        Me.NavBarItem8.ImageOptions.LargeImageIndex = 3
        Me.NavBarItem8.ImageOptions.LargeImageSize = New System.Drawing.Size(20, 20)
        Me.NavBarItem8.ImageOptions.SmallImageSize = New System.Drawing.Size(20, 20)
        Me.NavBarItem8.Name = "NavBarItem8"
        '
        'NavBarItem1
        '
        resources.ApplyResources(Me.NavBarItem1, "NavBarItem1")
        Me.NavBarItem1.ImageOptions.LargeImageIndex = 0
        Me.NavBarItem1.ImageOptions.LargeImageSize = New System.Drawing.Size(24, 24)
        Me.NavBarItem1.Name = "NavBarItem1"
        '
        'NavBarItem2
        '
        resources.ApplyResources(Me.NavBarItem2, "NavBarItem2")
        Me.NavBarItem2.ImageOptions.LargeImageIndex = 1
        Me.NavBarItem2.Name = "NavBarItem2"
        '
        'NavBarItem3
        '
        resources.ApplyResources(Me.NavBarItem3, "NavBarItem3")
        Me.NavBarItem3.ImageOptions.LargeImageIndex = 2
        Me.NavBarItem3.Name = "NavBarItem3"
        '
        'NavBarItem4
        '
        resources.ApplyResources(Me.NavBarItem4, "NavBarItem4")
        Me.NavBarItem4.ImageOptions.LargeImageIndex = 3
        Me.NavBarItem4.Name = "NavBarItem4"
        '
        'lblNomeCliente
        '
        Me.lblNomeCliente.Appearance.ForeColor = System.Drawing.Color.White
        Me.lblNomeCliente.Appearance.Options.UseForeColor = True
        resources.ApplyResources(Me.lblNomeCliente, "lblNomeCliente")
        Me.lblNomeCliente.Name = "lblNomeCliente"
        '
        'lblVersionNr
        '
        Me.lblVersionNr.Appearance.ForeColor = System.Drawing.Color.White
        Me.lblVersionNr.Appearance.Options.UseForeColor = True
        resources.ApplyResources(Me.lblVersionNr, "lblVersionNr")
        Me.lblVersionNr.Name = "lblVersionNr"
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
        'lblPartnershipCert
        '
        Me.lblPartnershipCert.Appearance.ForeColor = System.Drawing.Color.White
        Me.lblPartnershipCert.Appearance.Options.UseForeColor = True
        resources.ApplyResources(Me.lblPartnershipCert, "lblPartnershipCert")
        Me.lblPartnershipCert.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblPartnershipCert.Name = "lblPartnershipCert"
        '
        'lblPlaceholderUtilizador
        '
        Me.lblPlaceholderUtilizador.Appearance.ForeColor = System.Drawing.Color.DimGray
        Me.lblPlaceholderUtilizador.Appearance.Options.UseForeColor = True
        resources.ApplyResources(Me.lblPlaceholderUtilizador, "lblPlaceholderUtilizador")
        Me.lblPlaceholderUtilizador.Name = "lblPlaceholderUtilizador"
        '
        'lblPlaceholderPassword
        '
        Me.lblPlaceholderPassword.Appearance.ForeColor = System.Drawing.Color.DimGray
        Me.lblPlaceholderPassword.Appearance.Options.UseForeColor = True
        resources.ApplyResources(Me.lblPlaceholderPassword, "lblPlaceholderPassword")
        Me.lblPlaceholderPassword.Name = "lblPlaceholderPassword"
        '
        'picCustomerLogo
        '
        resources.ApplyResources(Me.picCustomerLogo, "picCustomerLogo")
        Me.picCustomerLogo.BackColor = System.Drawing.Color.Transparent
        Me.picCustomerLogo.Name = "picCustomerLogo"
        Me.picCustomerLogo.TabStop = False
        '
        'lblWebsite
        '
        Me.lblWebsite.Appearance.ForeColor = System.Drawing.Color.White
        Me.lblWebsite.Appearance.Options.UseForeColor = True
        resources.ApplyResources(Me.lblWebsite, "lblWebsite")
        Me.lblWebsite.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblWebsite.Name = "lblWebsite"
        '
        'lblTELRAREN
        '
        Me.lblTELRAREN.Appearance.ForeColor = System.Drawing.Color.White
        Me.lblTELRAREN.Appearance.Options.UseForeColor = True
        resources.ApplyResources(Me.lblTELRAREN, "lblTELRAREN")
        Me.lblTELRAREN.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblTELRAREN.Name = "lblTELRAREN"
        '
        'lblHelp
        '
        Me.lblHelp.Appearance.ForeColor = System.Drawing.Color.White
        Me.lblHelp.Appearance.Image = CType(resources.GetObject("lblHelp.Appearance.Image"), System.Drawing.Image)
        Me.lblHelp.Appearance.Options.UseForeColor = True
        Me.lblHelp.Appearance.Options.UseImage = True
        resources.ApplyResources(Me.lblHelp, "lblHelp")
        Me.lblHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblHelp.Name = "lblHelp"
        '
        'labelDownloadCrystal
        '
        Me.labelDownloadCrystal.Appearance.ForeColor = System.Drawing.Color.White
        Me.labelDownloadCrystal.Appearance.Options.UseForeColor = True
        resources.ApplyResources(Me.labelDownloadCrystal, "labelDownloadCrystal")
        Me.labelDownloadCrystal.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.labelDownloadCrystal.ImageOptions.Alignment = System.Drawing.ContentAlignment.MiddleRight
        Me.labelDownloadCrystal.ImageOptions.SvgImage = CType(resources.GetObject("labelDownloadCrystal.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.labelDownloadCrystal.Name = "labelDownloadCrystal"
        '
        'txtLogoLanletia
        '
        Me.txtLogoLanletia.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.txtLogoLanletia, "txtLogoLanletia")
        Me.txtLogoLanletia.Name = "txtLogoLanletia"
        Me.txtLogoLanletia.TabStop = False
        '
        'frmLogin
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.txtLogoLanletia)
        Me.Controls.Add(Me.lblHelp)
        Me.Controls.Add(Me.lblTELRAREN)
        Me.Controls.Add(Me.lblWebsite)
        Me.Controls.Add(Me.picCustomerLogo)
        Me.Controls.Add(Me.lblPlaceholderPassword)
        Me.Controls.Add(Me.lblPlaceholderUtilizador)
        Me.Controls.Add(Me.lblPartnershipCert)
        Me.Controls.Add(Me.lblNomeClienteVal)
        Me.Controls.Add(Me.lblVersionNr)
        Me.Controls.Add(Me.lblNomeCliente)
        Me.Controls.Add(Me.NavBarControl1)
        Me.Controls.Add(Me.labelDownloadCrystal)
        Me.Controls.Add(Me.lblAssemblyVersion)
        Me.Controls.Add(Me.picAppLogo)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.cboDatabases)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtUsername)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmLogin"
        Me.ShowIcon = False
        CType(Me.txtUsername.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboDatabases.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPassword.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picAppLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NavBarControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picCustomerLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLogoLanletia, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtUsername As DevExpress.XtraEditors.TextEdit
    Friend WithEvents btnOK As DevExpress.XtraEditors.SimpleButton
    Public WithEvents imgList_Flags As System.Windows.Forms.ImageList
    Friend WithEvents cboDatabases As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents txtPassword As DevExpress.XtraEditors.TextEdit
    Friend WithEvents picAppLogo As System.Windows.Forms.PictureBox
    Friend WithEvents lblAssemblyVersion As DevExpress.XtraEditors.LabelControl
    Public WithEvents imgList_SelectedFlags As System.Windows.Forms.ImageList
    Friend WithEvents NavBarControl1 As DevExpress.XtraNavBar.NavBarControl
    Friend WithEvents lblNomeCliente As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NavBarGroup1 As DevExpress.XtraNavBar.NavBarGroup
    Friend WithEvents NavBarItem1 As DevExpress.XtraNavBar.NavBarItem
    Friend WithEvents NavBarItem5 As DevExpress.XtraNavBar.NavBarItem
    Friend WithEvents NavBarItem6 As DevExpress.XtraNavBar.NavBarItem
    Friend WithEvents NavBarItem7 As DevExpress.XtraNavBar.NavBarItem
    Friend WithEvents NavBarItem8 As DevExpress.XtraNavBar.NavBarItem
    Friend WithEvents NavBarItem2 As DevExpress.XtraNavBar.NavBarItem
    Friend WithEvents NavBarItem3 As DevExpress.XtraNavBar.NavBarItem
    Friend WithEvents NavBarItem4 As DevExpress.XtraNavBar.NavBarItem
    Friend WithEvents lblVersionNr As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblNomeClienteVal As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblPartnershipCert As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblPlaceholderUtilizador As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblPlaceholderPassword As DevExpress.XtraEditors.LabelControl
    Friend WithEvents picCustomerLogo As System.Windows.Forms.PictureBox
    Friend WithEvents lblWebsite As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblTELRAREN As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblHelp As DevExpress.XtraEditors.LabelControl
    Friend WithEvents labelDownloadCrystal As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtLogoLanletia As System.Windows.Forms.PictureBox
End Class
