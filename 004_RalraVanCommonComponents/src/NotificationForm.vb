' A modal pop-up form for composing a notification, covering recipients, subject, HTML body,
' sending account and file attachments, which it passes to Notifications.SetNotification. The
' caller sets ConnectionString and a Notification before the form loads, and may also set
' TemplateType, LanguageCode and AtributosNotificacao. OnLoad fills the language, template and
' account editors from lists loaded lazily on first read, then picks defaults. Changing the
' template or the language regenerates the subject and body through RefreshTemplate, which first
' copies the editors back into the Notification with RefreshNotification. Save copies the editors
' back the same way, marks the body as modified when it differs from the first message loaded,
' stores the notification and keeps the returned id in NotificationId.
Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports Lanletia.QuavaTia.Controls
Imports Lanletia.QuavaTia.Dictionary.Libraries
Imports Lanletia.QuavaTia.Imagens
Imports Lanletia.QuavaTia.OfficeTools
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.GalveTor.Shared.Libraries.Notifications
Imports RalraVan.CommonComponents.ComponentesVisuais
Imports RalraVan.CommonComponents.Extensions
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Public Class NotificationForm
    Inherits APopUpForm
    ''' <summary>
    ''' KeyPreview lets OnKeyUp see key presses whichever child control has focus. The account and
    ''' template layout items start hidden until the Ctrl+Alt+C shortcut reveals them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.ShowAdvancedContacts = False

        Me.AllowDrop = True
        Me.KeyPreview = True

        Me.contasEnvio.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        Me.templatesMensagem.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never

    End Sub

    ''' <summary>
    ''' Created on the first click of btnSeeSuggestedContacts and reused afterwards, so later
    ''' openings refresh its contacts instead of building a new form.
    ''' </summary>
    Dim suggestedContactsForm As AddContactsForm = Nothing
    ''' <summary>
    ''' Handed to AddContactsForm only when that form is first created. Changes made after the first
    ''' opening are not passed to the reused form.
    ''' </summary>
    Public Property AdditionalSuggestedContacts As List(Of Notifications.SuggestedContact) = Nothing

    ''' <summary>
    ''' Ctrl+Alt+C makes the hidden account and template layout items visible. Nothing in this class
    ''' hides them again.
    ''' </summary>
    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        If e.Control And e.Alt And e.KeyCode = Keys.C Then
            Me.contasEnvio.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
            Me.templatesMensagem.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
        End If
    End Sub
    ''' <summary>
    ''' Must be set before the form loads. OnLoad throws when it is empty, and every lazy list
    ''' queries through it.
    ''' </summary>
    Public Property ConnectionString As String = String.Empty
    ''' <summary>
    ''' Filters the template list. When it is empty, OnLoad does not preselect a template.
    ''' </summary>
    Public Property TemplateType As String = String.Empty
    ''' <summary>
    ''' Selects the language variant of a template's subject and body, and the language shown first.
    ''' txtIDLingua_EditValueChanged replaces it when the user picks another language.
    ''' </summary>
    Public Property LanguageCode As String = Application.CurrentCulture.Name
    Public Property EntIdForSuggestedContacts As String = String.Empty
    ''' <summary>
    ''' Zero until Save succeeds, then holds the id returned by Notifications.SetNotification.
    ''' </summary>
    Public Property NotificationId As Integer = 0
    ''' <summary>
    ''' Key/value pairs written into the template body by RefreshTemplate, replacing the §key§
    ''' placeholders.
    ''' </summary>
    Public Property AtributosNotificacao As Dictionary(Of String, String) = New Dictionary(Of String, String)
    ''' <summary>
    ''' Stored in a context-menu item's Tag so that OnDeleteItemClick removes exactly the attachment
    ''' the menu was opened for.
    ''' </summary>
    Class MenuColumnInfo
        Sub New(ByRef Attachment As Notifications.Notification.Attachment)
            Me.Attachment = Attachment
        End Sub

        Public Attachment As Notifications.Notification.Attachment
    End Class

    ''' <summary>
    ''' One row of the WLanguages table: ID, description (translated through the dictionary before
    ''' display) and culture code.
    ''' </summary>
    Friend Class Lingua
        Public Property ID As Integer
        Public Property Descr As String
        Public Property Code As String
    End Class

    Dim _Linguas As List(Of Lingua) = Nothing
    ''' <summary>
    ''' Queried once on first read and cached for the form's lifetime, so ConnectionString must
    ''' already be set by then.
    ''' </summary>
    Friend ReadOnly Property Linguas As List(Of Lingua)
        Get
            If _Linguas Is Nothing Then
                Dim table As DataSet = DBHelper.ExecuteDataSet(Me.ConnectionString, "SELECT ID, Descr,Code FROM WLanguages")

                Me._Linguas = (From Row In table.Tables(0).AsEnumerable Select New Lingua() With {.ID = BUtils.ACInt(Row.Item("ID")), .Descr = BUtils.ACStr(Row.Item("Descr")), .Code = BUtils.ACStr(Row.Item("Code"))}).ToList
            End If

            Return Me._Linguas
        End Get
    End Property


    ''' <summary>
    ''' Loads the active templates of TemplateType on first read. Assigning Nothing makes the next
    ''' read reload from the database, which btnTemplate_Click relies on.
    ''' </summary>
    Public Property Templates As List(Of Notifications.Template)
        Get
            If Me._Templates Is Nothing Then
                Me._Templates = Notifications.GetTemplates(Me.ConnectionString, New Notifications.Template.Filter() With {.Type = Me.TemplateType, .Activo = True}).ToList
            End If

            Return Me._Templates
        End Get
        Set(value As List(Of Notifications.Template))
            Me._Templates = value
        End Set
    End Property

    Dim _Templates As List(Of Notifications.Template)
    Dim _Accounts As List(Of Notifications.Account)

    ''' <summary>
    ''' Loaded on first read and cached. Assigning Nothing forces a reload, as btnAccounts_Click
    ''' does after the accounts form returns OK.
    ''' </summary>
    Public Property Accounts As List(Of Notifications.Account)
        Get
            If Me._Accounts Is Nothing Then
                Me._Accounts = Notifications.GetAccounts(Me.ConnectionString)
            End If

            Return Me._Accounts
        End Get
        Set(value As List(Of Notifications.Account))
            Me._Accounts = value
        End Set
    End Property

    ''' <summary>
    ''' OR'ed into the window class style in CreateParams so the caption offers no close command.
    ''' The dialog is then left through Save or Cancel, each of which sets DialogResult.
    ''' </summary>
    Private Const CP_NOCLOSE_BUTTON As Integer = &H200

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        DevExpress.Skins.SkinManager.EnableFormSkins()
        DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Me.AdjustToSearchSize()

        ' For each language with a code, a list position is stored as the item value, the image
        ' index and the entry in IDLinguaIndex. For example, IDs 5 and 9 at positions 0 and 1 give
        ' {5→0, 9→1}.
        Dim images As New ImageCollection()
        Dim defaultimage As Image = UtilidadesImagem.GetDevExpressIcone("Question", CType(3, DevExpress.Utils.Design.ImageType))
        For index As Integer = 0 To Me.Linguas.Count - 1
            Dim lang As Lingua = Me.Linguas(index)
            Dim code As String = lang.Code
            If String.IsNullOrEmpty(code) = False Then
                Dim flag As Image = IconController.Instance.GetIcon(code, IconController.enumIconSize.Medium)
                ' A missing flag icon comes back as Nothing, which fails this test, so the
                ' question icon is used instead.
                If TypeOf flag Is Object Then
                    images.AddImage(flag)
                Else
                    images.AddImage(defaultimage)
                End If

                Me.IDLinguaIndex.Add(lang.ID, index)
                Me.txtIDLingua.Properties.Items.Add(DictionaryController.Instance.GetDictionaryValue(lang.Descr), New ImageComboBoxItem(index), index)
            End If
        Next
        Me.txtIDLingua.Properties.SmallImages = images

        If String.IsNullOrEmpty(Me.ConnectionString) Then
            Throw New Exception("Não definiu a conexão.")
        End If

        Me.txtTemplateID.Initialize(Me.Templates, "Id", "Description", Nothing, False, True, 0)
        Me.txtAccountID.Initialize(Me.Accounts, "ID", "Descr", Nothing, False, True, 0)

        ' Prefers the template flagged TemplateDefault and otherwise takes the first one. Setting
        ' EditValue fires txtTemplate_EditValueChanged, which rebuilds the Notification, so the
        ' Notification must already be assigned.
        If Me.Templates.Any AndAlso String.IsNullOrEmpty(Me.TemplateType) = False Then
            Dim templateDefaultId As Integer? = Me.Templates.FirstOrDefault(Function(template) template.TemplateDefault)?.Id
            If templateDefaultId Is Nothing Then templateDefaultId = Me.Templates.FirstOrDefault.Id
            Me.txtTemplateID.EditValue = templateDefaultId
        End If

        ' The account comes from the selected template's ContaEnvioDefault when that is above
        ' zero, otherwise from the account flagged IsDefault. If neither exists, the account
        ' already shown is kept.
        If Me.Accounts.Any Then
            'Coloca a conta associada ao modelo
            Dim template As Notifications.Template = Me.Templates.FirstOrDefault(Function(x) x.Id = BUtils.ACInt(Me.txtTemplateID.EditValue))
            If template IsNot Nothing AndAlso template.ContaEnvioDefault IsNot Nothing AndAlso template.ContaEnvioDefault > 0 Then
                Me.txtAccountID.EditValue = template.ContaEnvioDefault
            Else
                Dim account As Notifications.Account = Me.Accounts.FirstOrDefault(Function(acc) acc.IsDefault)
                If account IsNot Nothing Then
                    Me.txtAccountID.EditValue = account.ID
                End If
            End If
        End If

        ' Maps LanguageCode to its Lingua, that Lingua's ID to its position, and the position to
        ' the combo item with that ImageIndex. Assigning the item object itself matches the type
        ' test in txtIDLingua_EditValueChanged, which then regenerates the template.
        If String.IsNullOrEmpty(Me.LanguageCode) = False AndAlso Me.Linguas.Any(Function(w) w.Code = Me.LanguageCode) Then
            Me.txtIDLingua.EditValue = Me.txtIDLingua.Properties.Items.Where(Function(w) w.ImageIndex = Me.IDLinguaIndex(Me.Linguas.Where(Function(l) l.Code = Me.LanguageCode).FirstOrDefault.ID)).FirstOrDefault
        End If

        Extensions.Extensions.SetMandatoryValidation(Me.txtTo)
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim _err As New BError
        ' Refreshing first makes the Notification reflect the editors before validation and
        ' saving. Only the To field is required; CC and BCC may be empty.
        Me.RefreshNotification()
        If String.IsNullOrEmpty(Me.txtTo.EditValue.ToString) Then
            MessageController.Instance.ShowMessage("Campos obrigatórios não preenchidos!", MessageController.enumIcon.Error)
        Else
            Try
                ' Both texts lose CR and LF and have runs of spaces collapsed, so line-break or
                ' spacing differences do not count as a change. For example, "<p>Hi  there</p>"
                ' with a trailing CRLF equals "<p>Hi there</p>". With no original message, any
                ' non-empty body counts as modified.
                If String.Join(" ", Me.MensagemOriginal.Replace(vbCr, "").Replace(vbLf, "").Split({" "}, StringSplitOptions.RemoveEmptyEntries)).Equals(String.Join(" ", Me.txtMessage.Document.HtmlText.Replace(vbCr, "").Replace(vbLf, "").Split({" "}, StringSplitOptions.RemoveEmptyEntries))) = False Then
                    Me.Notification.MensagemNotificacaoModificada()
                End If
                ' A failure here is caught below and shown as validation errors. DialogResult is
                ' then not set, so the dialog stays open.
                Me.NotificationId = Notifications.SetNotification(Me.ConnectionString, Me.Notification)
                _err.SetSuccess(BError.enumOperSuccess.CreatedRecord, Me.NotificationId)
                MessageController.Instance.ShowMessage(_err)
                Me.DialogResult = DialogResult.OK
            Catch ex As Exception
                _err.SetError(ex)
                XtraMessageBox.Show(_err.GetErrorsAsString(BError.enumErrorType.Validate), My.Resources.Errors.EnvioDeNotificacao, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If

    End Sub


    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ClassStyle = cp.ClassStyle Or CP_NOCLOSE_BUTTON
            Return cp
        End Get
    End Property

    Private Sub btnShowAdvancedDestinataries_Click(sender As Object, e As EventArgs)
        Me.ShowAdvancedContacts = Not Me.ShowAdvancedContacts
    End Sub

    Public Property ShowAdvancedContacts As Boolean = True

    ''' <summary>
    ''' The setter pushes every field into the editors, joining each recipient type's emails with ";
    ''' ". It binds the grid to the same Attachments list, so later adds and removes show after a
    ''' refresh, and lays the body out as A4 landscape with 0.4 inch margins.
    ''' </summary>
    Public Property Notification As Notification
        Get
            Return Me._Notification
        End Get
        Set(value As Notification)
            Me._Notification = value

            Me.txtAccountID.EditValue = Me._Notification.Account
            Me.txtTo.EditValue = String.Join("; ", Me._Notification.Destinataries.Where(Function(d) d.Type = Notifications.Notification.Destinatary.enumType.[TO]).Select(Function(d) d.Email))
            Me.txtCC.EditValue = String.Join("; ", Me._Notification.Destinataries.Where(Function(d) d.Type = Notifications.Notification.Destinatary.enumType.cc).Select(Function(d) d.Email))
            Me.txtBCC.EditValue = String.Join("; ", Me._Notification.Destinataries.Where(Function(d) d.Type = Notifications.Notification.Destinatary.enumType.bcc).Select(Function(d) d.Email))

            Me.txtSubject.EditValue = Me._Notification.Subject

            Me.grdAttachments.DataSource = Me.Notification.Attachments
            Me.grdAttachments.RefreshDataSource()

            Me.txtMessage.Document.HtmlText = Me._Notification.Message
            Me.txtMessage.Document.Unit = DevExpress.Office.DocumentUnit.Inch
            Me.txtMessage.Document.Sections(0).Page.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
            Me.txtMessage.Document.Sections(0).Page.Landscape = True

            Me.txtMessage.Document.Sections(0).Margins.Left = 0.4F
            Me.txtMessage.Document.Sections(0).Margins.Top = 0.4F
            Me.txtMessage.Document.Sections(0).Margins.Right = 0.4F
            Me.txtMessage.Document.Sections(0).Margins.Bottom = 0.4F
            Me.txtMessage.ActiveViewType = DevExpress.XtraRichEdit.RichEditViewType.Simple

            ' The baseline is captured once, from the first non-empty message assigned. It is read
            ' back from the editor's HtmlText so it has the same formatting that Save compares
            ' against, and later template regenerations do not move it.
            If String.IsNullOrEmpty(Me.MensagemOriginal) AndAlso String.IsNullOrEmpty(Me._Notification.Message) = False Then
                Me.MensagemOriginal = String.Copy(Me.txtMessage.Document.HtmlText)
            End If
        End Set
    End Property
    Dim _Notification As Notification

    ''' <summary>
    ''' After regenerating, the template's default account replaces the current one only when it is
    ''' above zero. Otherwise the user's account choice stays.
    ''' </summary>
    Private Sub txtTemplate_EditValueChanged(sender As Object, e As EventArgs) Handles txtTemplateID.EditValueChanged
        Me.RefreshTemplate()
        Dim template As Notifications.Template = Me.Templates.FirstOrDefault(Function(x) x.Id = BUtils.ACInt(Me.txtTemplateID.EditValue))

        If template IsNot Nothing AndAlso template.ContaEnvioDefault IsNot Nothing AndAlso template.ContaEnvioDefault > 0 Then
            Me.txtAccountID.EditValue = template.ContaEnvioDefault
        End If
    End Sub

    ''' <summary>
    ''' RefreshNotification runs first so recipients and attachments survive the rebuild. The
    ''' template's subject and body then overwrite any manual edits. When no template has the
    ''' selected id, both become Nothing.
    ''' </summary>
    Private Sub RefreshTemplate()
        Me.RefreshNotification()
        Me.Notification.Subject = Me.Templates.FirstOrDefault(Function(t) t.Id = CInt(Me.txtTemplateID.EditValue))?.GetSubject(Me.LanguageCode)
        Me.Notification.Message = Me.Templates.FirstOrDefault(Function(t) t.Id = CInt(Me.txtTemplateID.EditValue))?.GetTemplate(Me.LanguageCode)

        ' For example, attribute {"Code","X-42"} turns both "§code§" and "&sect;CODE&sect;" into
        ' "X-42". Substitution is skipped when there are no attributes or no message.
        If Me.AtributosNotificacao.Count > 0 AndAlso Me.Notification.Message IsNot Nothing Then
            Me.AtributosNotificacao.ToList.ForEach(
                Sub(atributo)
                    Dim value As String = BUtils.ACStr(atributo.Value)

                    ' Placeholders appear either as a literal §key§ or HTML-encoded as
                    ' &sect;key&sect;, so both forms are replaced, case-insensitively.
                    Dim rgx As New Regex($"§{atributo.Key}§", RegexOptions.IgnoreCase)
                    Me.Notification.Message = rgx.Replace(Me.Notification.Message, value)

                    Dim rgx1 As New Regex($"&sect;{atributo.Key}&sect;", RegexOptions.IgnoreCase)
                    Me.Notification.Message = rgx1.Replace(Me.Notification.Message, value)
                End Sub)
        End If

        ' The parsed result goes through the Notification setter, which reloads all editors from
        ' it.
        Me.Notification = Notifications.ParseNotification(Me.Notification, Me.LanguageCode, Me.Templates.FirstOrDefault(Function(t) t.Id = CInt(Me.txtTemplateID.EditValue)), Me.ConnectionString)
    End Sub


    ''' <summary>
    ''' Maps a language ID to its position in Linguas. It is filled in OnLoad and read back by
    ''' ImageIndex when the language changes.
    ''' </summary>
    Dim IDLinguaIndex As New Dictionary(Of Integer, Integer)
    Dim MensagemOriginal As String = String.Empty

    ''' <summary>
    ''' Reverses the mapping: with {5→0, 9→1}, an item with ImageIndex 1 gives ID 9 and that
    ''' language's Code. If the value is not a known item, LanguageCode stays unchanged but the
    ''' template is still regenerated.
    ''' </summary>
    Private Sub txtIDLingua_EditValueChanged(sender As Object, e As EventArgs) Handles txtIDLingua.EditValueChanged
        If Me.txtIDLingua.EditValue IsNot Nothing AndAlso Me.txtIDLingua.EditValue.GetType Is GetType(ImageComboBoxItem) AndAlso Me.IDLinguaIndex.Any(Function(w) w.Value = DirectCast(Me.txtIDLingua.EditValue, ImageComboBoxItem).ImageIndex) Then
            Dim indexLingua As Integer = DirectCast(Me.txtIDLingua.EditValue, ImageComboBoxItem).ImageIndex
            Dim idLingua As Integer = Me.IDLinguaIndex.Where(Function(w) w.Value = indexLingua).FirstOrDefault.Key

            If Me.Linguas.Any(Function(w) w.ID = idLingua) Then
                Me.LanguageCode = Me.Linguas.Where(Function(w) w.ID = idLingua).FirstOrDefault.Code
            End If
        End If

        Me.RefreshTemplate()
    End Sub

    Private Sub btnAttachment_Click(sender As Object, e As EventArgs) Handles btnAttachment.Click
        Dim open As New OpenFileDialog()
        If open.ShowDialog = DialogResult.OK Then
            Me.AddAttachment(open.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the grid's default menu with a single delete item, only when the click lands in a
    ''' row. The attachment used is the focused row's.
    ''' </summary>
    Private Sub grdAttachmentsView_PopupMenuShowing(ByVal sender As Object, ByVal e As PopupMenuShowingEventArgs) Handles grdAttachmentsView.PopupMenuShowing
        Dim view As GridView = CType(sender, GridView)
        Dim hitInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = view.CalcHitInfo(e.Point)
        If hitInfo.InRow Then
            Dim anexo As Notifications.Notification.Attachment = CType(view.GetRow(view.FocusedRowHandle), Notifications.Notification.Attachment)
            Dim menu As DXSubMenuItem = e.Menu
            menu.Items.Clear()
            menu.Items.Add(CreateCheckItem("Apagar", anexo, Me.txtImageCollection.Images(0)))
        End If
    End Sub

    ''' <summary>
    ''' Writes the attachment to a new randomly named temp file that keeps its extension in lower
    ''' case, then opens it through the shell. For example, "Report.PDF" becomes
    ''' "&lt;temp&gt;\&lt;random&gt;.pdf".
    ''' </summary>
    Private Sub grdViewAttachments(sender As Object, e As EventArgs) Handles grdAttachmentsView.DoubleClick
        Dim ea As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
        Dim _grdView As GridView = TryCast(sender, GridView)
        Dim info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = _grdView.CalcHitInfo(ea.Location)

        If info.InRow OrElse info.InRowCell Then
            Dim anexo As Notifications.Notification.Attachment = CType(_grdView.GetRow(_grdView.FocusedRowHandle), Notifications.Notification.Attachment)
            Dim tempFile As String = Path.ChangeExtension(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()), Path.GetExtension(anexo.Name).ToLower)
            My.Computer.FileSystem.WriteAllBytes(tempFile, anexo.File, True)
            System.Diagnostics.Process.Start(tempFile)
        End If
    End Sub

    ''' <summary>
    ''' Creates an unchecked check item wired to OnDeleteItemClick, with the attachment stored in
    ''' its Tag.
    ''' </summary>
    Function CreateCheckItem(ByVal caption As String, ByRef Attachment As Notifications.Notification.Attachment, ByVal image As Image) As DXMenuCheckItem
        Dim item As DXMenuCheckItem = New DXMenuCheckItem(caption, False, image, New EventHandler(AddressOf OnDeleteItemClick))
        item.Tag = New MenuColumnInfo(Attachment)
        Return item
    End Function


    ''' <summary>
    ''' Removes the attachment by reference from the list the grid is bound to, then refreshes the
    ''' grid to show the change.
    ''' </summary>
    Sub OnDeleteItemClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim item As DXMenuCheckItem = CType(sender, DXMenuCheckItem)
        Dim info As MenuColumnInfo = CType(item.Tag, MenuColumnInfo)
        If info IsNot Nothing Then
            Me.Notification.Attachments.Remove(info.Attachment)
            Me.grdAttachments.RefreshDataSource()
        End If
    End Sub

    ''' <summary>
    ''' After the accounts form returns OK, the cache is cleared and the reloaded list is rebound to
    ''' the lookup.
    ''' </summary>
    Private Sub btnAccounts_Click(sender As Object, e As EventArgs) Handles btnAccounts.Click
        Dim form As New AccountsForm With {.ConnectionString = Me.ConnectionString}
        If form.ShowDialog = DialogResult.OK Then
            Me.Accounts = Nothing
            Me.txtAccountID.Properties.DataSource = Me.Accounts
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub RefreshNotification()
        Me.Notification.Account = CInt(Me.txtAccountID.EditValue)
        Me._Notification.Destinataries.Clear()
        Me._Notification.Destinataries.AddRange(CStr(Me.txtTo.EditValue).Split({";"}, StringSplitOptions.RemoveEmptyEntries).ToList.Select(Function(email) New Notifications.Notification.Destinatary() With {.Email = email, .EmployeeId = 0, .Type = Notifications.Notification.Destinatary.enumType.[TO]}))
        Me._Notification.Destinataries.AddRange(CStr(Me.txtCC.EditValue).Split({";"}, StringSplitOptions.RemoveEmptyEntries).ToList.Select(Function(email) New Notifications.Notification.Destinatary() With {.Email = email, .EmployeeId = 0, .Type = Notifications.Notification.Destinatary.enumType.cc}))
        Me._Notification.Destinataries.AddRange(CStr(Me.txtBCC.EditValue).Split({";"}, StringSplitOptions.RemoveEmptyEntries).ToList.Select(Function(email) New Notifications.Notification.Destinatary() With {.Email = email, .EmployeeId = 0, .Type = Notifications.Notification.Destinatary.enumType.bcc}))

        Me.Notification.Subject = CStr(Me.txtSubject.EditValue)
        Me.Notification.Message = Me.txtMessage.Document.HtmlText

    End Sub

    ''' <summary>
    ''' Only the first dropped file is attached. Any failure, such as an unreadable file, is
    ''' swallowed and leaves the form unchanged.
    ''' </summary>
    Private Sub NotificationForm_DragDrop(sender As Object, e As DragEventArgs) Handles MyBase.DragDrop
        Try

            Dim filenames As System.Array = CType(e.Data.GetData(DataFormats.FileDrop), System.Array)
            If Not filenames Is Nothing Then
                Me.AddAttachment(filenames.GetValue(0).ToString)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Offers Copy only for file lists, so other dragged data is refused before DragDrop.
    ''' </summary>
    Private Sub NotificationForm_DragEnter(sender As Object, e As DragEventArgs) Handles MyBase.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Reads the whole file into memory and rebinds the grid so the new row appears.
    ''' </summary>
    Private Sub AddAttachment(FileName As String)
        Me.Notification.Attachments.Add(New Notifications.Notification.Attachment() With {.File = My.Computer.FileSystem.ReadAllBytes(FileName), .Name = Path.GetFileName(FileName)})
        Me.grdAttachments.DataSource = Me.Notification.Attachments
        Me.grdAttachments.RefreshDataSource()

    End Sub

    ''' <summary>
    ''' After the templates form returns OK, the cached templates are discarded and reloaded into
    ''' the lookup.
    ''' </summary>
    Private Sub btnTemplate_Click(sender As Object, e As EventArgs) Handles btnTemplate.Click
        Dim form As New TemplatesForm() With {.ConnectionString = Me.ConnectionString}
        If form.ShowDialog = DialogResult.OK Then
            Me.Templates = Nothing
            Me.txtTemplateID.Properties.DataSource = Me.Templates
        End If
    End Sub

    ''' <summary>
    ''' The contacts form receives the current To, CC and BCC text. On OK its three lists replace
    ''' all three fields, including any left unchanged.
    ''' </summary>
    Private Sub btnSeeSuggestedContacts_Click(sender As Object, e As EventArgs) Handles btnSeeSuggestedContacts.Click


        If Me.suggestedContactsForm Is Nothing Then
            Me.suggestedContactsForm = New AddContactsForm(Me.ConnectionString, BUtils.ACStr(Me.txtTo.EditValue), BUtils.ACStr(Me.txtCC.EditValue), BUtils.ACStr(Me.txtBCC.EditValue), Me.AdditionalSuggestedContacts)
        Else
            Me.suggestedContactsForm.RefreshContacts(BUtils.ACStr(Me.txtTo.EditValue), BUtils.ACStr(Me.txtCC.EditValue), BUtils.ACStr(Me.txtBCC.EditValue))
        End If

        If Me.suggestedContactsForm.ShowDialog() = DialogResult.OK Then
            Me.txtTo.EditValue = Me.suggestedContactsForm.ToContacts
            Me.txtCC.EditValue = Me.suggestedContactsForm.CCContacts
            Me.txtBCC.EditValue = Me.suggestedContactsForm.BCCContacts
        End If


    End Sub
End Class
