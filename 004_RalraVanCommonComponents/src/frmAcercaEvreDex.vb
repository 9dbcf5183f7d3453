' Shows an about dialog with the client name and database version taken from the profile passed to
' the constructor. The dialog closes on Escape, and two labels turn bold on hover and open
' external web pages when clicked.
Option Explicit On

Imports Lanletia.Shared.Libraries
Imports Lanletia.Shared.Libraries.Authentication

Public Class frmAcercaEvreDex

    Private _prof As IProfile = Nothing

    Public Sub New(ByVal profile As IProfile)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Routes key presses to the form before the focused child control, so the form's KeyDown
        ' handler sees Escape wherever focus is.
        Me.KeyPreview = True

        ' Add any initialization after the InitializeComponent() call.

        _prof = profile

        ' The profile itself is dereferenced here, so a Nothing profile throws. A profile without
        ' a database leaves both labels with their designer text.
        If Not IsNothing(_prof.Database) Then
            lblNomeClienteVal.Text = _prof.Database.NomeCliente
            lblVersionNr.Text = _prof.Database.Application.DataBaseVersion
        End If

    End Sub

    Private Sub frmAcerca_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub frmAcerca_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load


        ' Builds the hover font from the label's current font, changing only its style to bold.
        lblASOFT.AppearanceHovered.Font = New System.Drawing.Font(lblASOFT.Font, System.Drawing.FontStyle.Bold)
        lblPartnershipCert.AppearanceHovered.Font = New System.Drawing.Font(lblPartnershipCert.Font, System.Drawing.FontStyle.Bold)

    End Sub

    Private Sub lblPartnershipCert_Click(sender As Object, e As EventArgs) Handles lblPartnershipCert.Click

        System.Diagnostics.Process.Start("https://pinpoint.microsoft.com/pt-pt/companies/1000000001")

    End Sub

    Private Sub lblASOFT_Click(sender As Object, e As EventArgs) Handles lblASOFT.Click

        System.Diagnostics.Process.Start("https://www.assoft.org/pt/artigos/38/diretorio-de-associados-e-utentes/")

    End Sub

End Class
