' Lets the user build To, CC and BCC address strings by picking email addresses from a grid of
' suggested contacts. The three text editors are seeded from the constructor or from
' RefreshContacts, and grid double-clicks or the To/CC/BCC buttons append the selected contact's
' email to one of them. Suggestions are loaded lazily on first access: the caller's extra contacts
' come first, then those from Notifications.GetSuggestedContacts for the stored connection string.
' On load, the form closes with a warning if there are no suggestions. The public To/CC/BCC
' properties only receive the editor text when the OK/Cancel control raises its save event.
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.GalveTor.Shared.Libraries.Notifications
Imports RalraVan.CommonComponents.Extensions

Public Class AddContactsForm
    ''' <summary>
    ''' Holds Nothing until the save event has run, even when the constructor seeded the editors.
    ''' </summary>
    Public ReadOnly Property ToContacts As String
        Get
            Return _ToContacts
        End Get
    End Property
    Public ReadOnly Property CCContacts As String
        Get
            Return _CCContacts
        End Get
    End Property
    Public ReadOnly Property BCCContacts As String
        Get
            Return _BCCContacts
        End Get
    End Property


    Private ConnectionString As String
    Private _ToContacts As String
    Private _CCContacts As String
    Private _BCCContacts As String

    ''' <summary>
    ''' The cache is refilled on any read while it is empty, so if both sources return nothing, each
    ''' access queries the connection again.
    ''' </summary>
    Private Property _SuggestedContacts As List(Of SuggestedContact) = New List(Of SuggestedContact)

    Friend ReadOnly Property SuggestedContacts As List(Of SuggestedContact)
        Get
            ' Once the list holds at least one contact it is never reloaded, so later changes to
            ' AdditionalSuggestedContacts are ignored.
            If Not _SuggestedContacts.Any Then
                If AdditionalSuggestedContacts IsNot Nothing AndAlso AdditionalSuggestedContacts.Any Then
                    _SuggestedContacts.AddRange(AdditionalSuggestedContacts)
                End If
                _SuggestedContacts.AddRange(Notifications.GetSuggestedContacts(ConnectionString))
            End If
            Return _SuggestedContacts
        End Get
    End Property

    ''' <summary>
    ''' Must be set before the form loads to take effect, because the first non-empty read of
    ''' SuggestedContacts fixes the list.
    ''' </summary>
    Public Property AdditionalSuggestedContacts As List(Of SuggestedContact) = Nothing


    Public Sub New(ConString As String)
        InitializeComponent()
        ConnectionString = ConString

    End Sub

    Public Sub New(ConString As String, ToContacts As String, CCContacts As String, BCCContacts As String)
        ' Delegates with no additional suggestions, so only the connection-string lookup supplies
        ' contacts.
        Me.New(ConString, ToContacts, CCContacts, BCCContacts, Nothing)
    End Sub


    Public Sub New(ConString As String, ToContacts As String, CCContacts As String, BCCContacts As String, AdditionalSuggestedContacts As List(Of SuggestedContact))
        InitializeComponent()
        ConnectionString = ConString
        txtTo.EditValue = ToContacts
        txtCC.EditValue = CCContacts
        txtBCC.EditValue = BCCContacts
        Me.AdditionalSuggestedContacts = AdditionalSuggestedContacts
    End Sub

    ''' <summary>
    ''' Replaces the editor text only; the public properties keep their old values until the next
    ''' save.
    ''' </summary>
    Public Sub RefreshContacts(ToContacts As String, CCContacts As String, BCCContacts As String)
        txtTo.EditValue = ToContacts
        txtCC.EditValue = CCContacts
        txtBCC.EditValue = BCCContacts
    End Sub

    Private Sub AddContactsForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Binding the grid reads SuggestedContacts, which triggers the lazy load before the
        ' emptiness check below.
        InitializeGrid()
        ' Sets To as the default target for double-clicks.
        btnTo.Checked = True

        If Not SuggestedContacts.Any Then
            MessageController.Instance.ShowMessage(My.Resources.Errors.NaoExistemContactosSugeridos, MessageController.enumIcon.Warning)
            Me.Close()
            Return
        End If
    End Sub

    Private Sub InitializeGrid()
        grdContacts.SetBaseConfiguration()
        grdContacts.HasRowFilter = True
        grdContacts.AllowSummaries = False
        grdContacts.AllowDelete = False

        grdContacts.AllowNew = False
        grdContacts.AllowUpdate = False
        grdContacts.ShowIndicator = True

        grdContactView.OptionsSelection.EnableAppearanceFocusedRow = True

        grdContactView.AddColumn(New Extensions.Column With {.FieldName = "Email", .Caption = My.Resources.Errors.Email, .Visible = True, .Width = 150})
        grdContactView.AddColumn(New Extensions.Column With {.FieldName = "Nome", .Caption = My.Resources.Errors.Nome, .Width = 50, .Visible = True})
        grdContactView.AddColumn(New Extensions.Column With {.FieldName = "Observacoes", .Caption = My.Resources.Errors.Observacoes, .Width = 50, .Visible = True})

        grdContacts.DataSource = SuggestedContacts
    End Sub


    ''' <summary>
    ''' The hit test rejects double-clicks on column headers and empty space, so only a click on a
    ''' data row with a focused value adds a contact.
    ''' </summary>
    Private Sub grdContactView_DoubleClick(sender As Object, e As EventArgs) Handles grdContactView.DoubleClick
        Dim view As DevExpress.XtraGrid.Views.Grid.GridView = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)
        Dim point As System.Drawing.Point = view.GridControl.PointToClient(Control.MousePosition)
        Dim info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = view.CalcHitInfo(point)

        If Not info.InColumn AndAlso info.InRow AndAlso view.FocusedValue IsNot Nothing Then
            ' Takes the first selected row rather than the hit row.
            Dim Contact As SuggestedContact = DirectCast(grdContactView.GetRow(grdContactView.GetSelectedRows(0)), SuggestedContact)
            If Contact IsNot Nothing Then
                ' The checked state of the three buttons decides the target field, checked in the
                ' order To, CC, BCC.
                If btnTo.Checked Then
                    AddContactToField(Contact.Email, enumField.To)
                ElseIf btnCC.Checked Then
                    AddContactToField(Contact.Email, enumField.CC)
                ElseIf btnBCC.Checked Then
                    AddContactToField(Contact.Email, enumField.BCC)
                End If
            End If
        End If
    End Sub

    Private Sub btnTo_Click(sender As Object, e As EventArgs) Handles btnTo.Click
        ' Does nothing when no row is selected.
        If grdContactView.GetSelectedRows.Count > 0 Then
            Dim Contact As SuggestedContact = DirectCast(grdContactView.GetRow(grdContactView.GetSelectedRows(0)), SuggestedContact)
            If Contact IsNot Nothing Then
                AddContactToField(Contact.Email, enumField.To)
            End If
        End If
    End Sub

    Private Sub btnCC_Click(sender As Object, e As EventArgs) Handles btnCC.Click
        If grdContactView.GetSelectedRows.Count > 0 Then
            Dim Contact As SuggestedContact = DirectCast(grdContactView.GetRow(grdContactView.GetSelectedRows(0)), SuggestedContact)
            If Contact IsNot Nothing Then
                AddContactToField(Contact.Email, enumField.CC)
            End If
        End If
    End Sub

    Private Sub btnBCC_Click(sender As Object, e As EventArgs) Handles btnBCC.Click
        If grdContactView.GetSelectedRows.Count > 0 Then
            Dim Contact As SuggestedContact = DirectCast(grdContactView.GetRow(grdContactView.GetSelectedRows(0)), SuggestedContact)
            If Contact IsNot Nothing Then
                AddContactToField(Contact.Email, enumField.BCC)
            End If
        End If
    End Sub


    Private Enum enumField
        [To]
        CC
        BCC
    End Enum

    ''' <summary>
    ''' An empty editor receives the bare address, and otherwise the address is appended after a ";
    ''' " separator. For example, an editor holding "a@x" becomes "a@x; b@y". Addresses are not
    ''' checked against existing text, so adding the same contact twice lists it twice.
    ''' </summary>
    Private Sub AddContactToField(email As String, field As enumField)
        Select Case field
            Case enumField.[To]
                If String.IsNullOrEmpty(txtTo.EditValue) Then
                    txtTo.EditValue = email
                Else
                    txtTo.EditValue += $"; {email}"
                End If

            Case enumField.CC
                If String.IsNullOrEmpty(txtCC.EditValue) Then
                    txtCC.EditValue = email
                Else
                    txtCC.EditValue += $"; {email}"
                End If

            Case enumField.BCC
                If String.IsNullOrEmpty(txtBCC.EditValue) Then
                    txtBCC.EditValue = email
                Else
                    txtBCC.EditValue += $"; {email}"
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Copies the editors' current text into the backing fields exposed by the read-only
    ''' properties. This is the only place those fields are written.
    ''' </summary>
    Private Sub txtOkCancelOperation_SaveEvent(sender As Object, e As OkCancelOperation.OperationEventArgs) Handles txtOkCancelOperation.SaveEvent
        _ToContacts = txtTo.EditValue
        _CCContacts = txtCC.EditValue
        _BCCContacts = txtBCC.EditValue
    End Sub
End Class
