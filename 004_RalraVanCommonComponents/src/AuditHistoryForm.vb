' Shows a pop-up that hosts an audit-history control and forwards its settings to that control.
' Connection string, current user, filter, configuration and search options set on the form are
' passed straight to the embedded control, and most are read back from it. When the control raises
' its filter event, the form queries the audit log with the current configuration and filters and
' gives the resulting list back to the control. Escape closes the form as cancelled and the save
' button closes it as accepted.
Imports Lanletia.Shared.Libraries

Public Class AuditHistoryForm
    Inherits APopUpForm

#Region "Propriedades"
    Private _StConnection As String
    ''' <summary>
    ''' The setter keeps a copy and also pushes the value into the embedded control; the filter
    ''' handler below reads this copy when querying audits, so set it before any search runs.
    ''' </summary>
    Public Property StConnection() As String
        Get
            Return _StConnection
        End Get
        Set(value As String)
            Me._StConnection = value
            Me.AuditHistory1.StConnection = value
        End Set
    End Property
    Private _CurrentUser As Integer
    Public Property CurrentUser() As Integer
        Get
            Return _CurrentUser
        End Get
        Set(value As Integer)
            Me._CurrentUser = value
            Me.AuditHistory1.CurrentUser = value
        End Set
    End Property

    Private _AuditFilter As AuditLog.Audit.Filter
    ''' <summary>
    ''' The value is stored and forwarded, but the filter-event handler builds a fresh filter from
    ''' the current properties rather than reusing this one.
    ''' </summary>
    Public Property AuditFilter() As AuditLog.Audit.Filter
        Get
            Return _AuditFilter
        End Get
        Set(value As AuditLog.Audit.Filter)
            Me._AuditFilter = value
            Me.AuditHistory1.AuditFilter = value
        End Set
    End Property
#End Region



    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' With KeyPreview on, the form sees key presses before the focused child control, so
        ' Escape reaches OnKeyUp wherever focus is.
        Me.KeyPreview = True
        ' Subscribing here means every filter request from the control is answered by
        ' AuditHistory_FilterEvent for the whole life of the form.
        Me.AdjustToSearchSize()
        ' Add any initialization after the InitializeComponent() call.
        AddHandler AuditHistory1.FilterEvent, AddressOf AuditHistory_FilterEvent
    End Sub

    Public Property ShowBtSave() As Boolean
        Get
            Return Me.btnSave.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.btnSave.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' There is no backing field; the embedded control alone holds this flag.
    ''' </summary>
    Public Property PermiteVerDiferencas As Boolean
        Set(value As Boolean)
            Me.AuditHistory1.PermiteVerDiferencas = value
        End Set
        Get
            Return Me.AuditHistory1.PermiteVerDiferencas
        End Get
    End Property

#Region " EVENTOS "
    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        If e.KeyCode = Keys.Escape Then
            ' Setting DialogResult on a form shown modally closes it, so Escape dismisses the
            ' history as cancelled.
            Me.DialogResult = DialogResult.Cancel
        End If
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' OK tells the caller of ShowDialog that the user chose to save.
        Me.DialogResult = DialogResult.OK
    End Sub
#End Region

#Region "Funções"
    ''' <summary>
    ''' Loads the history through the embedded control using the given configuration and key list.
    ''' </summary>
    Public Sub LoadAuditLogs(configuracaoAuditLog As AuditLog.Configuration, chaves As List(Of AuditLog.Configuration.Key))
        AuditHistory1.LoadAuditLogs(configuracaoAuditLog, chaves)
    End Sub
#End Region

#Region "passagem para baixo"
    <ComponentModel.Browsable(False)> _
    Public Property Audits As List(Of AuditLog.Audit)
        Get
            Return AuditHistory1.Audits
        End Get
        Set(value As List(Of AuditLog.Audit))
            AuditHistory1.Audits = value
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Property Configurations As List(Of AuditLog.Configuration)
        Get
            Return AuditHistory1.Configurations
        End Get
        Set(value As List(Of AuditLog.Configuration))
            AuditHistory1.Configurations = value
        End Set
    End Property
    <ComponentModel.Browsable(False)> _
    Public Property Configuration As AuditLog.Configuration
        Get
            Return AuditHistory1.Configuration
        End Get
        Set(value As AuditLog.Configuration)
            AuditHistory1.Configuration = value
        End Set
    End Property

    Public Property ReasonFilter As String
        Get
            Return AuditHistory1.ReasonFilter
        End Get
        Set(value As String)
            AuditHistory1.ReasonFilter = value
        End Set
    End Property

    Public Property KeyFilter As String
        Get
            Return AuditHistory1.KeyFilter
        End Get
        Set(value As String)
            AuditHistory1.KeyFilter = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here, so the accesses option can only be changed on the control itself.
    ''' </summary>
    Public ReadOnly Property ShowAccesses As Boolean
        Get
            Return AuditHistory1.ShowAccesses
        End Get
    End Property

    Public Property AllowSearch As Boolean
        Get
            Return AuditHistory1.AllowSearch
        End Get
        Set(value As Boolean)
            AuditHistory1.AllowSearch = value
        End Set
    End Property

    Private Sub AuditHistory_FilterEvent(sender As Object, e As EventArgs)
        ' Configuration must be set before the control raises this event, because its ModuleName,
        ' ModuleEntry and SearchPrefix are read here; StConnection and CurrentUser are used as
        ' cached on this form, and the returned list replaces the control's Audits.
        Me.Audits = AuditLog.GetAudits(StConnection, CurrentUser,
                 New AuditLog.Audit.Filter() With {.ModuleName = Configuration.ModuleName,
                                                    .ModuleEntry = Configuration.ModuleEntry,
                                                    .KeyFilter = KeyFilter,
                                                    .ReasonFilter = ReasonFilter,
                                                    .ShowAccesses = ShowAccesses,
                                                    .SearchPrefix = Configuration.SearchPrefix})
    End Sub

#End Region


End Class
