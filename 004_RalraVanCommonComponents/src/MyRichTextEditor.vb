' Wraps a DevExpress RichEditControl in a user control with a ribbon toolbar that follows editor
' focus, a configurable Enter key, and HTML, RTF and plain-text accessors. The constructor builds
' the designer parts, passes the editor to two service calls, and adds an image-by-URL button to
' the ribbon. Default fonts come from the global configuration. ConfigurarFontDefault sets the
' document defaults when a document is created or loaded, and AtualizarFonteDefault restyles the
' whole range after HTML or RTF leaves the document with no text. HTML export goes through
' CustomUriProvider, which turns local or unnamed images into inline Base64 data URIs.
Imports System.IO
Imports System.Text
Imports System.ComponentModel
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.Office.Utils
Imports DevExpress.XtraRichEdit
Imports DevExpress.Office.Services
Imports DevExpress.XtraRichEdit.API.Native
Imports Lanletia.Shared.Libraries

Partial Public Class MyRichTextEditor
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The inner editor that every text, view, read-only and shortcut member of this control reads
    ''' from or writes to.
    ''' </summary>
    Friend WithEvents txtEditText As DevExpress.XtraRichEdit.RichEditControl
    Friend WithEvents txtRibbonControl As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents IllustrationsRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.IllustrationsRibbonPageGroup
    Private WithEvents StylesRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.StylesRibbonPageGroup
    Friend WithEvents BehaviorManager1 As DevExpress.Utils.Behaviors.BehaviorManager
    Friend WithEvents SpellChecker1 As DevExpress.XtraSpellChecker.SpellChecker

#Region " Controllers "

#Region " Construtor"
    Public Sub New()

        MyBase.New()

        ' Must run first: the editor, ribbon, behaviour manager and spell checker fields used in
        ' the lines below are created here.
        Me.InitializeComponent()
        Me.ActiveViewType = DevExpress.XtraRichEdit.RichEditViewType.Simple
        ' Tab characters exported to HTML are written as this run of spaces instead of a tab
        ' marker.
        Me.EditorControl.Options.Export.Html.TabMarker = "                 "

        'O uso aqui é condicionado pelo parametro, não há uma alteração dinâmica.
        InteligenciaArtificialServico.PercorreControlos(Me.BehaviorManager1, Me.EditorControl)
        ' Receives the spell checker together with this whole control rather than only the inner
        ' editor.
        VerificacaoOrtograficaServico.IniciaVerificacaoOrtografica(Me.SpellChecker1, Me)

        'Adicionar botão de Imagem por URL
        Dim rpg As RibbonPageGroup = Me.txtRibbonControl.GetGroupByName(Me.IllustrationsRibbonPageGroup1.Name)
        ' Builds the image-by-URL button in code and appends it to the illustrations group found
        ' by that group's name.
        Dim insertPictureFromUrlItem As BarButtonItem = Me.txtRibbonControl.Items.CreateButton("InsertPictureFromUrl")
        ' Asks the bar manager for a fresh id so the new item does not collide with the ids of the
        ' designer's items.
        insertPictureFromUrlItem.Id = Me.txtRibbonControl.Manager.GetNewItemId()
        insertPictureFromUrlItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        insertPictureFromUrlItem.ImageOptions.Image = DevExpress.Images.ImageResourceCache.Default.GetImageById("imageimport", CType(2, DevExpress.Utils.Design.ImageSize), CType(5, DevExpress.Utils.Design.ImageType))
        insertPictureFromUrlItem.Caption = DictionaryController.Instance.GetDictionaryValue("Imagem por Hiperligação")
        insertPictureFromUrlItem.Hint = DictionaryController.Instance.GetDictionaryValue("Inserir uma imagem a partir de uma hiperligação.")
        AddHandler insertPictureFromUrlItem.ItemClick, AddressOf Me.InsertPictureFromUrl_ItemClick
        rpg.ItemLinks.Add(insertPictureFromUrlItem)
    End Sub

    ''' <summary>
    ''' Inserts nothing when the dialog is cancelled or the URL is blank. Otherwise an img tag with
    ''' the URL as its src is inserted at the caret, so the picture is referenced by address rather
    ''' than embedded.
    ''' </summary>
    Private Sub InsertPictureFromUrl_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        Using dialog As AdicionarImagemDeUrlForm = New AdicionarImagemDeUrlForm()
            If dialog.ShowDialog() = DialogResult.OK AndAlso Not String.IsNullOrWhiteSpace(dialog.UrlImagem) Then
                Me.txtEditText.Document.InsertHtmlText(Me.txtEditText.Document.CaretPosition, String.Format("<img src=""{0}"" alt="""" />", dialog.UrlImagem))
            End If
        End Using
    End Sub

#End Region

#Region " Opções Objecto "

    ''' <summary>
    ''' Determina se a Barra de Ferramentas é invisível quando o campo deixa de estar em foco.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property HideToolbarOnLeavecontrol() As Boolean = True

    ''' <summary>
    ''' True while the toolbar's font name or size editor is open. EditText_Leave checks it so the
    ''' ribbon stays visible while focus is inside one of those editors.
    ''' </summary>
    Private Property IsChangingFontOnToolbar() As Boolean = False


    ''' <summary>
    ''' Especifica se o Editor está neste momento em modo de edição HTML ou Simple.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False)> _
    Public Property ActiveViewType() As DevExpress.XtraRichEdit.RichEditViewType
        Get
            ' Reads the inner editor directly, so setting this property and reading it back always
            ' reflect the editor's real view.
            Return txtEditText.ActiveViewType
        End Get
        Set(ByVal value As DevExpress.XtraRichEdit.RichEditViewType)
            txtEditText.ActiveViewType = value
        End Set
    End Property

    Enum enumEnterMode
        ''' <summary>Aceita as introduções do Return como função de (Enter)</summary>
        Enter = 1
        ''' <summary>Aceita as introduções de Return como função de (SHIFT+Enter)</summary>
        [Break] = 2
    End Enum
    ''' <summary>
    ''' The shortcuts are only reassigned when the EnterMode setter runs, so this initial value by
    ''' itself assigns no keys.
    ''' </summary>
    Private _EnterMode As enumEnterMode = enumEnterMode.Enter
    ''' <summary>Aceita o objeto, de forma a permitir a criação de Novas Linhas através do SHIFT+.</summary>
    Public Property [EnterMode]() As enumEnterMode
        Get
            Return Me._EnterMode
        End Get
        Set(ByVal Value As enumEnterMode)
            Me._EnterMode = Value
            ' In Break mode the keys swap. Plain Enter inserts a line break and Shift+Enter starts
            ' a new paragraph. In Enter mode it is the reverse.
            If Me.EnterMode = enumEnterMode.Break Then
                txtEditText.AssignShortcutKeyToCommand(Keys.Enter, Keys.Shift, DevExpress.XtraRichEdit.Commands.RichEditCommandId.InsertParagraph)
                txtEditText.AssignShortcutKeyToCommand(Keys.Enter, Keys.None, DevExpress.XtraRichEdit.Commands.RichEditCommandId.InsertLineBreak)
            Else
                txtEditText.AssignShortcutKeyToCommand(Keys.Enter, Keys.Shift, DevExpress.XtraRichEdit.Commands.RichEditCommandId.InsertLineBreak)
                txtEditText.AssignShortcutKeyToCommand(Keys.Enter, Keys.None, DevExpress.XtraRichEdit.Commands.RichEditCommandId.InsertParagraph)
            End If
        End Set
    End Property

    Private _ToolbarVisible As Boolean = True
    Private _ToolbarSimplificada As Boolean = False

    Public Property ToolbarVisible() As Boolean
        Get
            Return Me._ToolbarVisible
        End Get
        Set(ByVal Value As Boolean)
            ' The ribbon is hidden first and shown again only if it is enabled and not set to hide
            ' on leave. With HideToolbarOnLeavecontrol True, it stays hidden until the editor
            ' gains focus.
            Me._ToolbarVisible = Value
            Me.txtRibbonControl.Visible = Me._ToolbarVisible
            Me.txtRibbonControl.Hide()
            If Me._ToolbarVisible AndAlso Not Me.HideToolbarOnLeavecontrol Then Me.txtRibbonControl.Show()
        End Set
    End Property

    ''' <summary>
    ''' Indica se esta a ser apresentada uma toolbar simplificada ou completa. A predefinição é completa (Falso).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public Property ToolbarSimplificada() As Boolean
        Get
            Return Me._ToolbarSimplificada
        End Get
        Set(ByVal value As Boolean)
            Me._ToolbarSimplificada = value
            ' Simplified mode uses the single-row layout and also hides the application button,
            ' the customize item and the quick access toolbar. Setting False restores the classic
            ' layout and the default settings.
            If Me._ToolbarSimplificada Then
                Me.txtRibbonControl.CommandLayout = DevExpress.XtraBars.Ribbon.CommandLayout.Simplified
                Me.txtRibbonControl.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.False
                Me.txtRibbonControl.ShowToolbarCustomizeItem = False
                Me.txtRibbonControl.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Hidden
            Else
                Me.txtRibbonControl.CommandLayout = DevExpress.XtraBars.Ribbon.CommandLayout.Classic
                Me.txtRibbonControl.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.Default
                Me.txtRibbonControl.ShowToolbarCustomizeItem = True
                Me.txtRibbonControl.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Default
            End If
        End Set
    End Property

    ''' <summary>
    ''' Items in this list are appended to the editor's context menu each time it opens. Nothing or
    ''' an empty list adds nothing.
    ''' </summary>
    Public Property MenuItemList() As List(Of DXMenuItem)

    ''' <summary>
    '''  Retorna uma instancia do objecto, para permitir alterar as suas propriedades sem ter que alterar os eventos subjacentes.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property MyObjRichTextEditor() As DevExpress.XtraRichEdit.RichEditControl
        Get
            Return Me.txtEditText
        End Get
    End Property

#End Region

#Region " Alterações Básicas do Controlo "

    Private Sub EditText_Enter(ByVal sender As Object, ByVal e As EventArgs)
        ' The ribbon appears only when the toolbar is enabled and the editor is editable, so a
        ' read-only editor never shows it on entry.
        If Me.ToolbarVisible And Not (Me.ReadOnly) Then
            Me.txtRibbonControl.Show()
        End If
    End Sub

    Private Sub EditText_Leave(ByVal sender As Object, ByVal e As EventArgs)
        ' Hides the ribbon only if hide-on-leave is on and no toolbar font editor is open;
        ' otherwise picking a font would close the toolbar under the user.
        If Me.ToolbarVisible AndAlso Me.HideToolbarOnLeavecontrol AndAlso Me.IsChangingFontOnToolbar = False Then Me.txtRibbonControl.Hide()
    End Sub

    Private Sub MyRichTextEditor_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.txtEditText.ActiveViewType = Me.ActiveViewType
        ' Starts hidden and is shown only if the editor already holds focus when the control
        ' loads, matching the Enter and Leave handlers.
        Me.txtRibbonControl.Hide() 'Iniciar com a ribbon control escondida

        If Me.ToolbarVisible AndAlso Me.HideToolbarOnLeavecontrol AndAlso Me.txtEditText.ContainsFocus Then
            Me.txtRibbonControl.Show()
        End If
    End Sub

    Private Sub txtEditText_EmptyDocumentCreated(sender As Object, e As EventArgs)
        Me.ConfigurarFontDefault()
    End Sub

    ''' <summary>
    ''' Unlike ConfigurarFontDefault, this changes the character formatting of the whole existing
    ''' range, and only with the values that are configured. An empty font name or a size of 0
    ''' leaves that property as it is, with no fallback.
    ''' </summary>
    Private Sub AtualizarFonteDefault()
        If Not ConfigurationController.Configuration Is Nothing Then
            ' BeginUpdateCharacters must be paired with EndUpdateCharacters below for the font
            ' changes to be applied to the range.
            Dim currentProperties As CharacterProperties = Me.txtEditText.Document.BeginUpdateCharacters(Me.txtEditText.Document.Range)
            Dim fontCamposRichText As String = ConfigurationController.Configuration.Configuration_Global.FontCamposRichText
            Dim tamanhoFontCamposRichText As Integer = ConfigurationController.Configuration.Configuration_Global.TamanhoFontCamposRichText

            If Not String.IsNullOrEmpty(fontCamposRichText) Then
                currentProperties.FontName = fontCamposRichText
            End If

            If tamanhoFontCamposRichText <> 0 Then
                currentProperties.FontSize = CType(tamanhoFontCamposRichText, Single)
            End If

            Me.txtEditText.Document.EndUpdateCharacters(currentProperties)
        End If
    End Sub

    ''' <summary>
    ''' Sets the document's default character properties, falling back to Arial at size 10 when the
    ''' configuration gives no font name or a size of 0. For example, a configured size of 12 with
    ''' no font name gives Arial 12. Nothing is changed when the document or the configuration is
    ''' Nothing.
    ''' </summary>
    Private Sub ConfigurarFontDefault()
        If Not Me.txtEditText.Document Is Nothing AndAlso Not ConfigurationController.Configuration Is Nothing Then
            Dim fontCamposRichText As String = ConfigurationController.Configuration.Configuration_Global.FontCamposRichText
            Dim tamanhoFontCamposRichText As Integer = ConfigurationController.Configuration.Configuration_Global.TamanhoFontCamposRichText

            If Not String.IsNullOrEmpty(fontCamposRichText) Then
                Me.txtEditText.Document.DefaultCharacterProperties.FontName = fontCamposRichText
            Else
                Me.txtEditText.Document.DefaultCharacterProperties.FontName = "Arial"
            End If

            If tamanhoFontCamposRichText <> 0 Then
                Me.txtEditText.Document.DefaultCharacterProperties.FontSize = CType(tamanhoFontCamposRichText, Single)
            Else
                Me.txtEditText.Document.DefaultCharacterProperties.FontSize = CType(10, Single)
            End If
        End If
    End Sub
#End Region

#Region " Métodos do Controlo "

    ''' <summary>
    ''' Retorna o estado corrente de html de todo o texto
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HtmlText() As String
        Get
            ' Exports the whole document. A new CustomUriProvider is passed so images become
            ' inline data URIs instead of external file links.
            Return Me.txtEditText.Document.GetHtmlText(Me.txtEditText.Document.Range, New CustomUriProvider)
        End Get
        Set(ByVal Value As String)
            ' Empty or Nothing input loads a minimal XHTML page whose body is one paragraph
            ' holding a non-breaking space, instead of loading an empty string.
            If String.IsNullOrEmpty(Value) Then
                Dim stringBuilder = New StringBuilder()

                stringBuilder.AppendLine("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd""> ")
                stringBuilder.AppendLine("<html xmlns=""http://www.w3.org/1999/xhtml""> ")
                stringBuilder.AppendLine(vbTab & "<head> ")
                stringBuilder.AppendLine(vbTab & vbTab & "<meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" /><title> ")
                stringBuilder.AppendLine(vbTab & vbTab & "</title> ")
                stringBuilder.AppendLine(vbTab & vbTab & "<style type=""text/css""> ")
                stringBuilder.AppendLine(vbTab & vbTab & vbTab & ".cs95E872D0{text-align:left;text-indent:0pt;margin:0pt 0pt 0pt 0pt} ")
                stringBuilder.AppendLine(vbTab & vbTab & vbTab & ".cs1B16EEB5{color:#000000;background-color:transparent;font-weight:normal;font-style:normal;} ")
                stringBuilder.AppendLine(vbTab & vbTab & "</style> ")
                stringBuilder.AppendLine(vbTab & "</head> ")
                stringBuilder.AppendLine(vbTab & "<body> ")
                stringBuilder.AppendLine(vbTab & vbTab & "<p class=""cs95E872D0""><span class=""cs1B16EEB5"">&nbsp;</span></p></body> ")
                stringBuilder.AppendLine("</html> ")

                ' The same markup is assigned both to the document and to the control.
                Me.txtEditText.Document.HtmlText = stringBuilder.ToString()
                Me.txtEditText.HtmlText = stringBuilder.ToString()
            Else
                Me.txtEditText.Document.HtmlText = Value
                Me.txtEditText.HtmlText = Value

                'Atualizar estilo default no Document dados fornecidos
                'foram limpos
                If String.IsNullOrEmpty(Me.txtEditText.Document.Text) OrElse String.IsNullOrEmpty(Me.txtEditText.Document.Text) Then
                    ' Runs only when the loaded HTML leaves no text, so restyling cannot overwrite
                    ' formatting carried by real content.
                    Me.AtualizarFonteDefault()
                End If
            End If
        End Set
    End Property

    Public Property RtfText() As String
        Get
            Return Me.txtEditText.RtfText
        End Get
        Set(ByVal value As String)
            Me.txtEditText.RtfText = value

            'Atualizar estilo default no Document dados fornecidos
            'foram limpos
            If String.IsNullOrEmpty(Me.txtEditText.Document.Text) OrElse String.IsNullOrEmpty(Me.txtEditText.Document.Text) Then
                ' Same rule as in HtmlText: the configured font is applied only when the RTF
                ' produced an empty document.
                Me.AtualizarFonteDefault()
            End If
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            Return Me.txtEditText.Text
        End Get
        Set(ByVal Value As String)
            Me.txtEditText.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Coloca/Obtém o estado do campo.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property [ReadOnly]() As Boolean
        Get
            ' Only the inner editor's flag is used; EditText_Enter reads it to decide whether to
            ' show the ribbon.
            Return Me.txtEditText.ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            Me.txtEditText.ReadOnly = Value
        End Set
    End Property

    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        MyBase.OnSizeChanged(e)
        ' Only the print layout view is zoomed, so the first section's page width fits the
        ' control's width minus 100 pixels. For example, a 900-pixel control and an 800-pixel page
        ' give a zoom factor of 1.0.
        If Me.txtEditText.ActiveViewType = DevExpress.XtraRichEdit.RichEditViewType.PrintLayout Then
            Dim largura As Integer = Me.Width - 100
            ' Converts the page width from document units to pixels at the editor's horizontal DPI
            ' so both sides of the ratio use the same unit.
            Dim larguraPagina As Single = DevExpress.Office.Utils.Units.DocumentsToPixelsF(Me.txtEditText.Document.Sections(0).Page.Width, Me.txtEditText.DpiX)
            Me.txtEditText.Views.PrintLayoutView.ZoomFactor = largura / larguraPagina
        End If
    End Sub

#End Region

#Region "CustomUriProvider"

    ''' <summary>
    ''' Supplies the URIs written into exported HTML. It gives no stylesheet location and embeds
    ''' images as data URIs where it can.
    ''' </summary>
    Public Class CustomUriProvider
        Implements IUriProvider

        Public Function CreateCssUri(ByVal rootUri As String, ByVal styleText As String, ByVal relativeUri As String) As String Implements IUriProvider.CreateCssUri
            ' Returns String.Empty for every stylesheet, whatever the arguments are.
            Return String.Empty
        End Function

        ''' <summary>
        ''' Embeds an image when it has no Uri and the root is "_files/", or when its Uri is a local
        ''' file. A web address is returned unchanged. Any exception, including a Uri that cannot be
        ''' parsed, falls back to image.Uri.
        ''' </summary>
        Public Function CreateImageUri(ByVal rootUri As String, ByVal image As OfficeImage, ByVal relativeUri As String) As String Implements IUriProvider.CreateImageUri
            Dim src As String
            Try
                If (String.IsNullOrEmpty(image.Uri) AndAlso rootUri.Equals("_files/")) OrElse New Uri(image.Uri).IsFile Then
                    Dim format As DevExpress.Drawing.DXImageFormat = image.DXImage.ImageFormat
                    ' Images with no Uri under the "_files/" root are always re-encoded as JPEG,
                    ' whatever their stored format.
                    If String.IsNullOrEmpty(image.Uri) AndAlso rootUri.Equals("_files/") Then
                        format = DevExpress.Drawing.DXImageFormat.Jpeg
                    End If
                    Using stream As New MemoryStream()
                        image.DXImage.Save(stream, format)
                        Dim imageBase64Data As String = Convert.ToBase64String(stream.ToArray())
                        Dim ext As String
                        ' The first Base64 character reflects the image's leading bytes and is
                        ' used as a format signature. A PNG, for example, encodes to text starting
                        ' with "i", so it gets "png". Unknown signatures default to "jpg".
                        Select Case imageBase64Data(0)
                            Case "/"c
                                ext = "jpg"
                                Exit Select
                            Case "i"c
                                ext = "png"
                                Exit Select
                            Case "R"c
                                ext = "gif"
                                Exit Select
                            Case "U"c
                                ext = "webp"
                                Exit Select
                            Case Else
                                ext = "jpg"
                                Exit Select
                        End Select
                        src = String.Format("data:image/{0};base64,{1}", ext, imageBase64Data)
                    End Using
                Else
                    src = image.Uri
                End If
            Catch ex As Exception
                src = image.Uri
            End Try
            Return src
        End Function

    End Class

#End Region

#Region " CustomPopupMenu "

    ''' <summary>
    ''' The same DXMenuItem instances from MenuItemList are added on every opening, not copies of
    ''' them.
    ''' </summary>
    Protected Sub txtEditText_PopupMenuShowing(ByVal sender As Object, ByVal e As DevExpress.XtraRichEdit.PopupMenuShowingEventArgs)
        ' Add MenuItems to PopupMenu.
        If Me.MenuItemList IsNot Nothing AndAlso Me.MenuItemList.Count > 0 Then
            For Each myMenuItem As DXMenuItem In Me.MenuItemList
                e.Menu.Items.Add(myMenuItem)
            Next
        End If
    End Sub

#End Region

#Region " IsChangingFont "
    ''' <summary>
    ''' This and the handler below raise the flag when a font editor opens; the two HiddenEditor
    ''' handlers clear it when the editor closes.
    ''' </summary>
    Private Sub ChangeFontNameItem1_ShowingEditor(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemCancelEventArgs)
        Me.IsChangingFontOnToolbar = True
    End Sub

    Private Sub ChangeFontSizeItem1_ShowingEditor(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemCancelEventArgs)
        Me.IsChangingFontOnToolbar = True
    End Sub

    Private Sub ChangeFontNameItem1_HiddenEditor(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        Me.IsChangingFontOnToolbar = False
    End Sub

    Private Sub ChangeFontSizeItem1_HiddenEditor(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        Me.IsChangingFontOnToolbar = False
    End Sub
#End Region

#Region " Propriedades Devolvidas "

    ''' <summary>
    ''' Kept so the provider registered on the previous load can be unregistered before a new one is
    ''' added.
    ''' </summary>
    Private _customUriProvider As CustomUriProvider

    ''' <summary>
    ''' Replaces any earlier provider so at most one of these instances stays registered with the
    ''' editor's URI service, then reapplies the configured default fonts for the new document.
    ''' </summary>
    Private Sub txtEditText_DocumentLoaded(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim uriService As IUriProviderService = txtEditText.GetService(Of IUriProviderService)()

        If uriService IsNot Nothing Then
            ' Without this step each document load would add another provider to the service.
            If Me._customUriProvider IsNot Nothing Then uriService.UnregisterProvider(Me._customUriProvider)
            Me._customUriProvider = New CustomUriProvider()
            uriService.RegisterProvider(Me._customUriProvider)
        End If

        ConfigurarFontDefault()


    End Sub

    ''' <summary>
    ''' Retorna o ObjRichTextEditor utilizado no formulário
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public Property EditorControl() As RichEditControl
        Get
            Return Me.txtEditText
        End Get
        Set(ByVal value As RichEditControl)
            ' Replaces the reference held by the field, so later members act on the assigned
            ' editor.
            Me.txtEditText = value
        End Set
    End Property

#End Region

#End Region

End Class
