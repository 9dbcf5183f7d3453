' Provides a strip of Cancel, Save and Save-and-New buttons that turns clicks into events for the
' hosting form and, unless a handler sets the event's Cancel flag, closes that form by setting its
' DialogResult. Setting Mode rewrites captions, icons and button visibility, and it reads
' HasSaveAndNew only at that moment, so HasSaveAndNew must be set before Mode. FieldsState enables
' or disables the save buttons, which also decides whether CloseForm asks for confirmation. Inside
' a LayoutControl, OnLoad docks the buttons to the right and pins the control to the bottom-right
' of its layout item.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout
Imports DevExpress.Utils
Imports Lanletia.QuavaTia.Imagens
Imports Lanletia.GalveTor.Shared.Libraries


Public Class OkCancelOperation
    Inherits System.Windows.Forms.UserControl


#Region "Events"

    Public Event CancelEvent As EventHandler
    Public Event SaveEvent As EventHandler(Of OperationEventArgs)
    Public Event SaveAndNewEvent As EventHandler(Of OperationEventArgs)

#End Region

#Region "Properties"

    Private _ConfirmOnCancel As Boolean = True
    ''' <summary>Messagebox perguntando se tem a certeza que queria cancelar</summary>
    Public Property ConfirmOnCancel As Boolean
        Get
            Return _ConfirmOnCancel
        End Get
        Set(ByVal value As Boolean)
            _ConfirmOnCancel = value
        End Set
    End Property

#Region "Buttons Caption"
    ''' <summary>
    ''' Maps to Enabled, not Visible, so False leaves the Cancel button shown but unclickable.
    ''' </summary>
    Public Property HasCalcelButton As Boolean
        Get
            Return btnCancel.Enabled
        End Get
        Set(ByVal value As Boolean)
            btnCancel.Enabled = value
        End Set
    End Property

    Public Property CancelText As String
        Get
            Return btnCancel.Text
        End Get
        Set(ByVal value As String)
            btnCancel.Text = value
        End Set
    End Property

    Public Property SaveText As String
        Get
            Return btnSave.Text
        End Get
        Set(ByVal value As String)
            btnSave.Text = value
        End Set
    End Property

    Public Property SaveAndNewText As String
        Get
            Return btnSaveAndNew.Text
        End Get
        Set(ByVal value As String)
            btnSaveAndNew.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Only a stored flag: it changes nothing until Mode is set to Normal or Edit, or FieldsState
    ''' is called.
    ''' </summary>
    Private _HasSaveAndNew As Boolean = False
    Public Property HasSaveAndNew As Boolean
        Get
            Return _HasSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            _HasSaveAndNew = value
        End Set
    End Property

#End Region

#Region "Buttons Icon"
    <System.ComponentModel.Browsable(False)> _
    Public Property CancelIcon As Image
        Get
            Return btnCancel.ImageOptions.Image
        End Get
        Set(ByVal value As Image)
            btnCancel.ImageOptions.Image = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property SaveIcon As Image
        Get
            Return btnSave.ImageOptions.Image
        End Get
        Set(ByVal value As Image)
            btnSave.ImageOptions.Image = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property SaveAndNewIcon As Image
        Get
            Return btnSaveAndNew.ImageOptions.Image
        End Get
        Set(ByVal value As Image)
            btnSaveAndNew.ImageOptions.Image = value
        End Set
    End Property
#End Region

    Public Property HasSaveButton As Boolean
        Get
            Return btnSave.Visible
        End Get
        Set(ByVal value As Boolean)
            btnSave.Visible = value
        End Set
    End Property

    Private _Mode As BUtils.enumMode
    Public Property Mode As BUtils.enumMode
        Get
            Return _Mode
        End Get
        Set(ByVal value As BUtils.enumMode)
            _Mode = value
            ' Switches on the value just stored, so the buttons are reconfigured every time Mode
            ' is assigned.
            Select Case Mode
                Case BUtils.enumMode.Normal, BUtils.enumMode.Edit
                    SaveText = "Guardar"
                    CancelText = My.Resources.Errors.Cancelar
                    HasSaveButton = True
                    ' Save-and-New is shown only in Normal or Edit and only if HasSaveAndNew was
                    ' already True; other modes leave its visibility as it was.
                    btnSaveAndNew.Visible = HasSaveAndNew
                Case BUtils.enumMode.Search
                    SaveText = My.Resources.Errors.btnPesquisar
                    ' Widens the button to at least 80 so the search caption fits, e.g. 60 becomes
                    ' 80 while 100 stays 100.
                    If btnSave.Width < 80 Then
                        btnSave.Width = 80
                    End If

                    SaveIcon = UtilidadesImagem.GetDevExpressIcone("find")
                    CancelText = My.Resources.Errors.Limpar
                    CancelIcon = UtilidadesImagem.GetDevExpressIcone("clear")
                ' Every other mode hides Save, so CloseForm skips the confirmation and goes
                ' straight to its last branch.
                Case Else
                    CancelText = My.Resources.Errors.Fechar
                    HasSaveButton = False
            End Select
        End Set
    End Property

    Public ReadOnly Property ButtonSaveAndNew As SimpleButton
        Get
            Return btnSaveAndNew
        End Get
    End Property

    Public ReadOnly Property ButtonSave As SimpleButton
        Get
            Return btnSave
        End Get
    End Property

    Public ReadOnly Property ButtonCancel As SimpleButton
        Get
            Return btnCancel
        End Get
    End Property


#End Region


    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.BackColor = Color.Transparent
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' The docking and size limits apply only when the parent is a LayoutControl; other parents
        ' keep the designer layout.
        If TypeOf Parent Is LayoutControl Then
            SuspendLayout()
            ButtonCancel.MaximumSize = New Size(150, 27)
            ButtonSave.MaximumSize = New Size(150, 27)
            ButtonSaveAndNew.MaximumSize = New Size(150, 27)
            ' A width of 0 leaves the width unlimited while capping the height at the 27 used for
            ' the buttons.
            Me.MaximumSize = New System.Drawing.Size(0, 27)
            ButtonCancel.Dock = DockStyle.Right
            ButtonSave.Dock = DockStyle.Right
            ButtonSaveAndNew.Dock = DockStyle.Right

            ' The lookup can return Nothing if the control is not registered as a layout item, so
            ' the alignment step is skipped then.
            Dim item As LayoutControlItem = CType(Parent, LayoutControl).GetItemByControl(Me)
            If item IsNot Nothing Then
                item.ContentHorzAlignment = HorzAlignment.Far
                item.ContentVertAlignment = VertAlignment.Bottom
                item.Update()
            End If
            ResumeLayout(True)
        End If
    End Sub

    ''' <summary>
    ''' When HasSaveAndNew is False, the Save-and-New button's Enabled state is left untouched.
    ''' </summary>
    Public Sub FieldsState(State As Boolean)
        btnSave.Enabled = State
        If HasSaveAndNew Then btnSaveAndNew.Enabled = State
    End Sub

    Public Sub CloseForm()
        ' Confirmation is asked only while Save is enabled and visible, i.e. the user could still
        ' save. In Search mode with ConfirmOnCancel False, Cancel only raises CancelEvent and
        ' leaves the form open, acting as the clear action. Any other case sets DialogResult
        ' directly without raising CancelEvent.
        If btnSave.Enabled AndAlso btnSave.Visible AndAlso ConfirmOnCancel Then
            If MessageController.Instance.ShowMessage(My.Resources.Errors.DesejaCancelar, MessageController.enumIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                Dim args As New OperationEventArgs
                RaiseEvent CancelEvent(Me, args)
                ' A CancelEvent handler can set Cancel to True to keep the form open after the
                ' user confirmed.
                If Not args.Cancel AndAlso ParentForm IsNot Nothing Then
                    ParentForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
                End If
            End If
            'Mode search
        ElseIf Mode = BUtils.enumMode.Search AndAlso Not ConfirmOnCancel Then
            RaiseEvent CancelEvent(Me, New OperationEventArgs)
        Else
            ParentForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' Goes through the same path as the Cancel button, so Escape gets the same confirmation rules.
    ''' </summary>
    Private Sub EscapeKeyPress()
        CloseForm()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        CloseForm()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim args As New OperationEventArgs
        RaiseEvent SaveEvent(Me, args)
        ' In Search mode Save only raises SaveEvent and never closes the form, so searches can be
        ' repeated.
        If Not args.Cancel AndAlso Mode <> BUtils.enumMode.Search AndAlso ParentForm IsNot Nothing Then
            ParentForm.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub btnSaveAndNew_Click(sender As Object, e As EventArgs) Handles btnSaveAndNew.Click
        ' The form is never closed here and the event's Cancel flag is not read, so the handler
        ' decides what happens next.
        RaiseEvent SaveAndNewEvent(Me, New OperationEventArgs)
    End Sub

    Public Class OperationEventArgs
        Inherits System.EventArgs

        ''' <summary>
        ''' Starts False; handlers set it to True to stop the control from setting the parent form's
        ''' DialogResult.
        ''' </summary>
        Public Property Cancel As Boolean = False

    End Class
End Class
