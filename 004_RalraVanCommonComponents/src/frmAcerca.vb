' Builds the "about" dialog from the given profile. The constructor chooses an embedded logo by
' the database's application type and shows the client name and database version. When the form is
' shown, it lists the file versions of a fixed set of assemblies found next to the executing
' assembly. Two labels act as hyperlinks: they change colour on hover and open a web page when
' clicked. Escape closes the dialog.
Imports System.IO
Imports Lanletia.Shared.Libraries.Authentication
Imports DevExpress.XtraEditors

Public Class frmAcerca
    ''' <summary>
    ''' Profile kept from the constructor; it is read only during construction.
    ''' </summary>
    Private _prof As IProfile = Nothing
    ''' <summary>
    ''' The profile must not be Nothing, because its Database property is read without a check.
    ''' </summary>
    Public Sub New(ByVal profile As IProfile)

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.KeyPreview = True

        _prof = profile

        Dim imgLogo As Image = Nothing

        ' An application type with no matching case leaves imgLogo as Nothing, and the picture box
        ' keeps whatever image the designer gave it.
        If Not IsNothing(_prof.Database) Then
            Select Case _prof.Database.ApplicationType

                Case IProfile.enumApplicationType.LabWayLIMS
                    imgLogo = GetImageFromResources("logo_labway_lims.png")

                Case IProfile.enumApplicationType.LabWayLIMS
                    imgLogo = GetImageFromResources("logo_labway_lims.png")

                Case IProfile.enumApplicationType.LabWayAqua
                    imgLogo = GetImageFromResources("logo_labway_aqua.png")

                Case IProfile.enumApplicationType.GalveTor
                    imgLogo = GetImageFromResources("logo_innovwa.png")

            End Select
        End If

        If Not IsNothing(imgLogo) Then
            picAppLogo.Image = imgLogo
        End If

        ' Without a database, the client-name and version labels keep their designer text.
        If Not IsNothing(_prof.Database) Then
            lblNomeClienteVal.Text = _prof.Database.NomeCliente
            lblVersionNr.Text = _prof.Database.Application.DataBaseVersion
        End If

    End Sub

    ''' <summary>
    ''' The assembly list is filled after the form is first shown, not in the constructor.
    ''' </summary>
    Private Sub frmAcerca_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown

        GetLoadedAssemblies()

    End Sub

    Private Sub frmAcerca_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then Me.Close()

    End Sub

    Private Sub frmAcerca_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ' 'partnership certificate
    Private Sub lblPartnershipCert_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPartnershipCert.MouseEnter
        ' Hovering turns the label orange and leaving turns it white, so it looks like a link.
        Me.lblPartnershipCert.ForeColor = Color.Orange
    End Sub
    Private Sub lblPartnershipCert_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPartnershipCert.MouseLeave
        Me.lblPartnershipCert.ForeColor = Color.White
    End Sub
    Private Sub lblPartnershipCert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPartnershipCert.Click
        ' Opens the page with the system's default handler for the address.
        System.Diagnostics.Process.Start("https://partners.example/companies/1000000001")
    End Sub

    ' ' moradas e contactos - ASOFT
    Private Sub lblASOFT_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblASOFT.MouseEnter
        Me.lblASOFT.ForeColor = Color.Orange
    End Sub
    Private Sub lblASOFT_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblASOFT.MouseLeave
        Me.lblASOFT.ForeColor = Color.White
    End Sub
    Private Sub lblASOFT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblASOFT.Click
        System.Diagnostics.Process.Start("https://www.assoft.org/pt/artigos/38/diretorio-de-associados-e-utentes/")
    End Sub

    ''' <summary>
    ''' Each name in the fixed list is checked in the folder of the executing assembly. A file that
    ''' is missing is skipped silently. Each file that exists adds one row, "InternalName   -
    ''' FileVersion", read from its version resource.
    ''' </summary>
    Private Sub GetLoadedAssemblies()

        Dim strAssemblies As New ArrayList
        Dim strCurrentDirectory As String

        strAssemblies.Add("Lanletia.exe")
        strAssemblies.Add("Lanletia.GalveTor.Shared.SearchController.dll")
        strAssemblies.Add("Lanletia.GalveTor.Shared.SearchProviders.dll")
        strAssemblies.Add("Lanletia.Shared.Libraries.dll")
        strAssemblies.Add("LanletiaFTPLib.dll")
        strAssemblies.Add("LanletiaInterfaces.dll")
        strAssemblies.Add("BiometricAPI.dll")
        strAssemblies.Add("CommonComponents.dll")
        strAssemblies.Add("ControlosEspeciais.dll")
        strAssemblies.Add("FrameWorkRules.dll")
        strAssemblies.Add("FrameworkRulesInterface.dll")
        strAssemblies.Add("Librarias.dll")
        strAssemblies.Add("Libraries.dll")

        For j As Integer = 0 To strAssemblies.Count - 1

            ' The folder is worked out again on every pass, but it is the same each time.
            strCurrentDirectory = New FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).Directory.FullName

            If System.IO.File.Exists(Path.Combine(strCurrentDirectory, strAssemblies(j))) Then

                'ASSEMBLY VERSION - the version number seen in the Add/Remove Programs dialog when the assembly is installed with Visual Studio Deployment.
                Dim objAsmNameVers As FileVersionInfo
                objAsmNameVers = FileVersionInfo.GetVersionInfo(Path.Combine(strCurrentDirectory, strAssemblies(j)))
                Me.ListBoxControl1.Items.Add(objAsmNameVers.InternalName + "   -   " + objAsmNameVers.FileVersion)

            End If

        Next j

    End Sub

    ''' <summary>
    ''' Loads an embedded image whose manifest name is the root namespace prefix plus imgName.
    ''' Nothing is returned when the resource is absent or when any exception occurs while decoding
    ''' it.
    ''' </summary>
    Private Function GetImageFromResources(ByVal imgName As String) As Image

        Dim oImg As Image = Nothing
        Try

            'Be sure to use the full path to the the chosen field
            Dim imgStream As Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("RalraVan.CommonComponents." & imgName)
            If Not IsNothing(imgStream) Then
                oImg = Image.FromStream(imgStream)
            End If

        Catch ex As Exception

        End Try

        Return oImg

    End Function

End Class
