' Shows a login dialog and hands its editors, labels, database list and OK button to a
' LoginController, which handles database selection, language, translation and the credential
' check. The constructor creates the controller first and only then picks the language, because
' SelectLanguageButton writes into the controller. Load checks for the report engine, loads the
' customer logo from the selected database and calls the controller's Load. Changing the database
' refreshes the controller's data, swaps the product logo by application type, retranslates the
' texts and reloads the customer logo. When Login succeeds from the OK button or the Enter key,
' the form sets DialogResult to OK and closes, and that result is how the caller learns the
' outcome.
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Threading
Imports System.Reflection
Imports System.Windows.Forms
Imports Lanletia.Shared.Libraries.Authentication
Imports Lanletia.Shared.Libraries
Imports Lanletia.GalveTor.Shared.Libraries
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

Public Class frmLogin
    ''' <summary>
    ''' Holds the application id from the constructor so that KeyUp can later decide whether the
    ''' extra shortcuts apply.
    ''' </summary>
    Private _applicationId As Lanletia.Shared.Libraries.Authentication.IProfile.enumApplicationID = 0
    ''' <summary>
    ''' Public, so code that holds the form can reach the controller and its state after the dialog
    ''' closes.
    ''' </summary>
    Public LoginController As LoginController = Nothing

    Public Sub New(ByVal applicationId As Lanletia.Shared.Libraries.Authentication.IProfile.enumApplicationID, ByVal databases As Lanletia.Shared.Libraries.Authentication.LoginDatabases, Optional ByVal params As String() = Nothing)
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The prompts copy the label texts as they stand right after InitializeComponent, so later
        ' changes to those labels do not reach the prompts.
        Me.txtUsername.Properties.NullValuePrompt = Me.lblPlaceholderUtilizador.Text
        Me.txtPassword.Properties.NullValuePrompt = Me.lblPlaceholderPassword.Text


        ' Add any initialization after the InitializeComponent() call.
        Me.LoginController = New LoginController(Me,
                                                 Me.txtUsername,
                                                 Me.txtPassword,
                                                 Me.cboDatabases,
                                                 Me.lblPlaceholderUtilizador,
                                                 Me.lblPlaceholderPassword,
                                                 Me.lblAssemblyVersion,
                                                 Me.lblNomeCliente,
                                                 Me.lblPartnershipCert,
                                                 Me.lblTELRAREN,
                                                 Me.lblNomeClienteVal,
                                                 Me.lblVersionNr,
                                                 databases,
                                                 params,
                                                 applicationId, btnOK)


        ' These steps must come after the controller is created, because SelectLanguageButton sets
        ' LoginController.SelectedLanguage and would fail on Nothing if it ran earlier.
        _applicationId = applicationId
        SelectLanguageButton()

        ' The embedded icon is loaded and shown only when the application id is zero.
        If (applicationId = 0) Then
            Me.Icon = GetEmbeddedIcon("Labway Res Ico.ico")
            Me.ShowIcon = True

        End If

        txtUsername.BackColor = System.Drawing.Color.FromArgb(101, 181, 216)
        txtPassword.BackColor = System.Drawing.Color.FromArgb(101, 181, 216)
        cboDatabases.BackColor = System.Drawing.Color.FromArgb(101, 181, 216)

    End Sub

    ''' <summary>
    ''' Any exception here hides the customer logo, gets logged, and skips the rest of the block;
    ''' for example, if CarregaImagemLogin throws, LoginController.Load never runs.
    ''' </summary>
    Private Sub frmLogin_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Chooses the installer link by process bitness, and the link caption comes from the
            ' translation dictionary.
            If Environment.Is64BitProcess Then
                Me.labelDownloadCrystal.Text = String.Format("<href=http://support.lanletia.com/downloads/ActualizaCrystalReport/ActualizaCrystalReport-64.msi>{0}</href>", DictionaryController.Instance.GetDictionaryValue("Atualizar versão Crystal Report"))
            Else
                Me.labelDownloadCrystal.Text = String.Format("<href=http://support.lanletia.com/downloads/ActualizaCrystalReport/ActualizaCrystalReport.msi>{0}</href>", DictionaryController.Instance.GetDictionaryValue("Atualizar versão Crystal Report"))
            End If
            ' AllowHtmlString makes the href tag render as a clickable link, which raises
            ' HyperlinkClick.
            Me.labelDownloadCrystal.AllowHtmlString = True
            Me.labelDownloadCrystal.Appearance.TextOptions.WordWrap = WordWrap.NoWrap
            Me.labelDownloadCrystal.Appearance.Options.UseTextOptions = True
            Me.labelDownloadCrystal.AutoSizeMode = LabelAutoSizeMode.Vertical
            ' The link stays hidden unless the report engine assembly fails to load.
            Me.labelDownloadCrystal.Visible = False
            If CheckCrystalReportVersion() = False Then
                Me.labelDownloadCrystal.Visible = True
            End If

            CarregaImagemLogin()

            Me.LoginController.Load()

        Catch exc As Exception
            Me.picCustomerLogo.Visible = False
            BError.LogSystemError(exc)
        End Try
    End Sub


    ''' <summary>
    ''' Shows the logo stored with the company only when a database with a non-empty connection
    ''' string is selected; a null or empty value hides the picture box. The bytes are decoded to a
    ''' bitmap, re-encoded as JPEG, resized with BUtils.ResizeFoto to the box size and then loaded.
    ''' </summary>
    Private Sub CarregaImagemLogin()
        If Me.LoginController.SelectedDatabase IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.LoginController.SelectedDatabase.ConnectionString) Then
            ' "top 1" with no ordering reads the logo of whichever Company row the server returns
            ' first.
            Dim logo = BUtils.ACByteNullable(DBHelper.ExecuteScalar(Me.LoginController.SelectedDatabase.ConnectionString, "select top 1 LogoCaixaLogin from Company"))
            If logo IsNot Nothing AndAlso logo.Length > 0 Then

                Using ms As New MemoryStream(logo), bmp As New Bitmap(ms)

                    Using _memoryStream As New MemoryStream()

                        bmp.Save(_memoryStream, ImageFormat.Jpeg)
                        ' The stream passed to Image.FromStream is not disposed, because GDI+
                        ' needs the source stream for as long as the image is in use.
                        Me.picCustomerLogo.Image = Image.FromStream(New MemoryStream(BUtils.ResizeFoto(_memoryStream.ToArray, picCustomerLogo.Width, Me.picCustomerLogo.Height)))
                        ' A left padding equal to the unused width pushes the image to the right
                        ' edge; for example, a 200-pixel box holding a 150-pixel image gets a
                        ' padding of 50.
                        Me.picCustomerLogo.Padding = New Padding(picCustomerLogo.Width - picCustomerLogo.Image.Width, 0, 0, 0)
                    End Using
                End Using


                Me.picCustomerLogo.Visible = True
            Else
                Me.picCustomerLogo.Visible = False
            End If
        Else
            Me.picCustomerLogo.Visible = False

        End If
    End Sub

    ''' <summary>
    ''' Escape closes the form without setting DialogResult. Enter tries the same login as the OK
    ''' button. Ctrl+Alt together with a letter key triggers the extra shortcuts.
    ''' </summary>
    Private Sub frmLogin_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim _ok As Boolean

        ' Login with <Enter>...
        If (e.KeyCode = Keys.Escape) Then
            Me.Close()
        ElseIf (e.KeyCode = Keys.Enter) Then
            _ok = Me.LoginController.Login(False, False)
            If (_ok = True) Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
            ' we don't want to play that windows beep now do we?
            System.Windows.Forms.SendKeys.Flush()
        ElseIf ((e.Control And e.Alt) = True) Then

            '' LogIn with defaults...
            If (e.KeyCode = Keys.A) Then
                ' Ctrl+Alt+A fills both editors with fixed values. The username must be set first,
                ' because txtUsername_TextChanged clears the password.
                Me.txtUsername.Text = "lanletia"
                Me.txtPassword.Text = "*"
            End If

            '' debug? start a debug instance of the application?
            If _applicationId = 0 Then
                ' Ctrl+Alt+B starts the external executable with a debug argument, and only after
                ' AdministrationCheck grants permission. Ctrl+Alt+C starts it with a config
                ' argument. Both shortcuts apply only when the application id is zero.
                If (e.KeyCode = Keys.B) Then
                    If (New AdministrationCheck(Me).CheckPermission()) Then
                        Process.Start("labway_aqua.exe", "-bd")
                    End If
                End If

                '' configurations?
                If (e.KeyCode = Keys.C) Then
                    Process.Start("labway_aqua.exe", "-config")
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Tries to load the report engine by its full strong name. Any load failure returns False, and
    ''' Load then shows the download link.
    ''' </summary>
    Private Shared Function CheckCrystalReportVersion() As Boolean
        Try
            Assembly.Load("CrystalDecisions.CrystalReports.Engine, Version=13.0.4000.0, Culture=neutral, PublicKeyToken=692fbea5521e1304")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub lblWebsite_Click(sender As Object, e As EventArgs) Handles lblWebsite.Click
        Process.Start("http://www.lanletia.com/")
    End Sub

    ''' <summary>
    ''' Links are matched by caption. Pressed and hot states use the highlighted flag list, and
    ''' every other state uses the normal list. Index 0 to 3 must follow the same pt-PT, es-ES,
    ''' en-US, pt-BR order in both image lists and in SelectLanguageButton.
    ''' </summary>
    Private Sub NavBarControl1_CustomDrawLink(sender As Object, e As DevExpress.XtraNavBar.ViewInfo.CustomDrawNavBarElementEventArgs) Handles NavBarControl1.CustomDrawLink
        Dim info = CType(e.ObjectInfo, DevExpress.XtraNavBar.ViewInfo.NavLinkInfoArgs)
        Dim link = info.Link
        If e.ObjectInfo.State = ObjectState.Pressed Then

            Select Case e.Caption
                Case Me.NavBarItem5.Caption ' pt-PT
                    e.Image = Me.imgList_SelectedFlags.Images(0)
                Case Me.NavBarItem6.Caption ' es-ES
                    e.Image = Me.imgList_SelectedFlags.Images(1)
                Case Me.NavBarItem7.Caption ' en-US
                    e.Image = Me.imgList_SelectedFlags.Images(2)
                Case Me.NavBarItem8.Caption ' pt-BR
                    e.Image = Me.imgList_SelectedFlags.Images(3)
            End Select
        ElseIf e.ObjectInfo.State = ObjectState.Hot Then
            Select Case e.Caption
                Case Me.NavBarItem5.Caption ' pt-PT
                    e.Image = Me.imgList_SelectedFlags.Images(0)
                Case Me.NavBarItem6.Caption ' es-ES
                    e.Image = Me.imgList_SelectedFlags.Images(1)
                Case Me.NavBarItem7.Caption ' en-US
                    e.Image = Me.imgList_SelectedFlags.Images(2)
                Case Me.NavBarItem8.Caption ' pt-BR
                    e.Image = Me.imgList_SelectedFlags.Images(3)
            End Select
        Else
            Select Case e.Caption
                Case Me.NavBarItem5.Caption ' pt-PT
                    e.Image = Me.imgList_Flags.Images(0)
                Case Me.NavBarItem6.Caption ' es-ES
                    e.Image = Me.imgList_Flags.Images(1)
                Case Me.NavBarItem7.Caption ' en-US
                    e.Image = Me.imgList_Flags.Images(2)
                Case Me.NavBarItem8.Caption ' pt-BR
                    e.Image = Me.imgList_Flags.Images(3)
            End Select
        End If
    End Sub

    Private Sub lblHelp_Click(sender As Object, e As EventArgs) Handles lblHelp.Click
        ' The help address is read from a configuration key of the selected database, so the
        ' handler needs SelectedDatabase to be set.
        Process.Start(Lanletia.Shared.Libraries.Configurations.GetValorChave(Me.LoginController.SelectedDatabase.ConnectionString, "AreaPrivada", "PathAjudaRemota"))
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim _ok As Boolean
        _ok = Me.LoginController.Login(False, False)
        If (_ok = True) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Any edit to the username clears the password, and an empty username disables OK.
    ''' </summary>
    Private Sub txtUsername_TextChanged(sender As Object, e As EventArgs) Handles txtUsername.TextChanged
        txtPassword.Text = ""
        If txtUsername.Text = "" Then
            btnOK.Enabled = False

        Else
            btnOK.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Only records the language; the texts are retranslated in NavBarControl1_Click, not here.
    ''' </summary>
    Private Sub NavBarItem5_LinkPressed(sender As Object, e As DevExpress.XtraNavBar.NavBarLinkEventArgs) Handles NavBarItem5.LinkPressed
        Me.LoginController.SelectedLanguage = "pt-PT"

    End Sub

    Private Sub NavBarItem6_LinkPressed(sender As Object, e As DevExpress.XtraNavBar.NavBarLinkEventArgs) Handles NavBarItem6.LinkPressed
        Me.LoginController.SelectedLanguage = "es-ES"

    End Sub

    Private Sub NavBarItem7_LinkPressed(sender As Object, e As DevExpress.XtraNavBar.NavBarLinkEventArgs) Handles NavBarItem7.LinkPressed
        Me.LoginController.SelectedLanguage = "en-US"

    End Sub

    Private Sub NavBarItem8_LinkPressed(sender As Object, e As DevExpress.XtraNavBar.NavBarLinkEventArgs) Handles NavBarItem8.LinkPressed
        Me.LoginController.SelectedLanguage = "pt-BR"
    End Sub

    ''' <summary>
    ''' Maps the thread culture tag to one of four languages, with the bare "es" and "en" tags
    ''' widened to their regional forms. Any other tag falls back to pt-PT; for example, "en-GB" and
    ''' "pt" both reach Case Else. Each branch also selects the matching link and gives it the
    ''' highlighted flag.
    ''' </summary>
    Private Sub SelectLanguageButton()
        'Obter Lingua do Windows
        Dim culture As String = Thread.CurrentThread.CurrentCulture.IetfLanguageTag

        Select Case culture
            Case "pt-PT"
                Me.LoginController.SelectedLanguage = culture
                Me.NavBarGroup1.SelectedLink = Me.NavBarItem5.Links(0)
                Me.NavBarItem5.LargeImage = Me.imgList_SelectedFlags.Images(0)

            Case "es-ES", "es"
                Me.LoginController.SelectedLanguage = "es-ES"
                Me.NavBarGroup1.SelectedLink = Me.NavBarItem6.Links(0)
                Me.NavBarItem6.LargeImage = Me.imgList_SelectedFlags.Images(1)

            Case "en-US", "en"
                Me.LoginController.SelectedLanguage = "en-US"
                Me.NavBarGroup1.SelectedLink = Me.NavBarItem7.Links(0)
                Me.NavBarItem7.LargeImage = Me.imgList_SelectedFlags.Images(2)

            Case "pt-BR"
                Me.LoginController.SelectedLanguage = culture
                Me.NavBarGroup1.SelectedLink = Me.NavBarItem8.Links(0)
                Me.NavBarItem8.LargeImage = Me.imgList_SelectedFlags.Images(3)

            Case Else
                Me.LoginController.SelectedLanguage = "pt-PT"
                Me.NavBarGroup1.SelectedLink = Me.NavBarItem5.Links(0)
                Me.NavBarItem5.LargeImage = Me.imgList_SelectedFlags.Images(0)
        End Select


    End Sub

    ''' <summary>
    ''' Returns Nothing when the resource is missing or cannot be read. Names are looked up under
    ''' the "RalraVan.CommonComponents." prefix.
    ''' </summary>
    Private Function GetImageFromResources(ByVal imgName As String) As Image
        Dim retVal As Image = Nothing
        Try
            Using PicStream = Assembly.GetExecutingAssembly().GetManifestResourceStream("RalraVan.CommonComponents." & imgName)

                If Not IsNothing(PicStream) Then
                    Using resImage = Image.FromStream(PicStream)
                        ' The copy into a new Bitmap keeps the returned image valid after the
                        ' resource stream is disposed at the end of the Using block.
                        retVal = New Bitmap(resImage)
                    End Using
                End If
            End Using

        Catch ex As Exception

        End Try

        Return retVal
    End Function

    Public Function GetEmbeddedIcon(ByVal strName As String) As System.Drawing.Icon
        ' Unlike GetImageFromResources, this performs no check for a missing resource stream.
        Return New System.Drawing.Icon(Assembly.GetExecutingAssembly().GetManifestResourceStream("RalraVan.CommonComponents." & strName))
    End Function

    Private Sub NavBarControl1_Click(sender As Object, e As EventArgs) Handles NavBarControl1.Click
        Me.LoginController.TranslateComponents()
    End Sub


    ''' <summary>
    ''' Runs on every database change. The controller refreshes first, so SelectedDatabase reflects
    ''' the new choice before its ApplicationType is read.
    ''' </summary>
    Private Sub cmbDatabases_EditValueChanged(sender As Object, e As EventArgs) Handles cboDatabases.EditValueChanged
        Me.LoginController.RefreshDatabaseInformation()

        Dim img As Image = Nothing

        ' An application type with no match leaves img as Nothing, so the previous product logo
        ' stays in place.
        Select Case Me.LoginController.SelectedDatabase.ApplicationType
            Case Lanletia.Shared.Libraries.Authentication.IProfile.enumApplicationType.LabWayLIMS
                img = GetImageFromResources("logo_labway_lims.png")
            Case Lanletia.Shared.Libraries.Authentication.IProfile.enumApplicationType.LabWayLIMS
                img = GetImageFromResources("logo_labway_lims.png")
            Case Lanletia.Shared.Libraries.Authentication.IProfile.enumApplicationType.LabWayAqua
                img = GetImageFromResources("logo_labway_aqua.png")
            Case Lanletia.Shared.Libraries.Authentication.IProfile.enumApplicationType.GalveTor
                img = GetImageFromResources("logo_innovwa.png")
        End Select

        If Not IsNothing(img) Then
            Using _memoryStream = New System.IO.MemoryStream()

                ' The image is re-encoded as PNG so that BUtils.ResizeFoto receives a byte array
                ' scaled to the picture box.
                img.Save(_memoryStream, Imaging.ImageFormat.Png)


                ' The old logo is disposed only after the replacement is assigned, so the
                ' PictureBox never holds a disposed image.
                Dim oldAppLogo As Image = picAppLogo.Image
                picAppLogo.Image = Image.FromStream(New IO.MemoryStream(BUtils.ResizeFoto(_memoryStream.ToArray, Me.picAppLogo.Width, Me.picAppLogo.Height)))
                If oldAppLogo IsNot Nothing Then oldAppLogo.Dispose()
            End Using
            img.Dispose()
        End If


        ' Retranslates for the new database and then reloads the customer logo from it.
        Me.LoginController.TranslateComponents()
        CarregaImagemLogin()
    End Sub

    ''' <summary>
    ''' Opens the address taken from the href tag of the label's HTML text.
    ''' </summary>
    Private Sub labelDownloadCrystal_HyperlinkClick(sender As Object, e As DevExpress.Utils.HyperlinkClickEventArgs) Handles labelDownloadCrystal.HyperlinkClick
        Process.Start(e.Link)
    End Sub
End Class
