' Asks the user for the reason of a change and writes it into the given audit. The reason text box
' writes each edit back to Audit.Reason and re-evaluates whether the form may close. When the
' configuration requires a reason, Save stays disabled and Escape does nothing until the text is
' non-empty. The window's close button is removed.
Imports Lanletia.Shared.Libraries

Public Class AuditReasonForm
    Inherits RalraVan.CommonComponents.APopUpForm


    ''' <summary>
    ''' Used as the window title when the form loads.
    ''' </summary>
    Public TextoForm As String = "Motivo da alteração"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        Me.KeyPreview = True
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private ReadOnly Property AllowClose As Boolean
        Get
            ' With ReasonInput AskMandatory and an empty reason the expression is Not (True And
            ' True), giving False; with any text, or any other input mode, it gives True.
            Return Not (Configuration.ReasonInput = AuditLog.Configuration.enumReasonInput.AskMandatory And String.IsNullOrEmpty(txtReason.EditValue))
        End Get
    End Property

#Region "Programming"
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Me.Text = TextoForm
        ' Turns on DevExpress skinning for form frames and forces the look-and-feel to refresh.
        DevExpress.Skins.SkinManager.EnableFormSkins()
        DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
    End Sub


    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        ' Escape only cancels when AllowClose permits it, so a mandatory reason cannot be skipped
        ' with the keyboard.
        If e.KeyCode = Keys.Escape AndAlso AllowClose Then
            Me.DialogResult = DialogResult.Cancel
        End If
    End Sub

#End Region
    Private _Configuration As AuditLog.Configuration
    Public Property Configuration() As AuditLog.Configuration
        Get
            Return _Configuration
        End Get
        Set(value As AuditLog.Configuration)
            _Configuration = value
            Me.btnSave.Enabled = Not (Configuration.ReasonInput = AuditLog.Configuration.enumReasonInput.AskMandatory And String.IsNullOrEmpty(txtReason.EditValue))
        End Set
    End Property
    Private _Audit As AuditLog.Audit
    Public Property Audit() As AuditLog.Audit
        Get
            Return _Audit
        End Get
        Set(value As AuditLog.Audit)
            _Audit = value
            ' Set Configuration before Audit: changing the text here can raise EditValueChanged,
            ' whose handler reads Configuration and Audit.
            Me.txtReason.EditValue = Audit.Reason
        End Set
    End Property

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub txtReason_EditValueChanged(sender As Object, e As EventArgs) Handles txtReason.EditValueChanged
        ' Keeps Audit.Reason in step with every edit, so the caller reads the typed reason from
        ' Audit after the dialog closes.
        Me.Audit.Reason = Me.txtReason.EditValue
        Me.btnSave.Enabled = Me.AllowClose
    End Sub

    Const CP_NOCLOSE_BUTTON = &H200
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim myCp As CreateParams = MyBase.CreateParams
            ' The class style 0x200 removes the window's close button, leaving Save or Escape as
            ' the ways out.
            myCp.ClassStyle = myCp.ClassStyle Or CP_NOCLOSE_BUTTON
            Return myCp
        End Get
    End Property
End Class
