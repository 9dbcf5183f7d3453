' Shows user messages in a WinForms application built on DevExpress. Input is either plain text or
' a BError collection, and text can be translated through DictionaryController. Each message
' becomes a modal XtraMessageBox, a desktop alert from AlertControl on the parent form, a
' dedicated unexpected-situation dialog, or only a log entry. A single instance lives in
' My.MySettings.Default.Context: Initialize configures it, and Instance creates a default one on
' first use. The many ShowMessage overloads fill in defaults and all funnel into the
' eleven-parameter overload, which picks the channel; alert buttons are rebuilt in BeforeFormShow
' and answered in ButtonClick.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports Lanletia.QuavaTia.Imagens
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries
Imports Lanletia.Shared.Libraries.Interfaces
Imports DevExpress.Utils.Html
Imports DevExpress.XtraBars.Alerter
Imports DevExpress.XtraEditors

Public Class MessageController

#Region "Consts"

    ''' <summary>
    ''' Name given to the alert copy button. ButtonClick matches it to copy the text, and
    ''' BeforeFormShow keeps the button with this name when it strips the others.
    ''' </summary>
    Private Const copybtn As String = "botaoCopiar"

#End Region

#Region "enums"

    ''' <summary>
    ''' Costumizavel makes the desktop alert load the image named by the caller instead of a
    ''' built-in one. Details has its own image in GetImage and is also used to show the full
    ''' details text.
    ''' </summary>
    Public Enum enumIcon
        Warning = 1
        Question = 2
        [Error] = 3
        Information = 4
        Exclamation = 5
        Success = 6
        Details = 7
        NotIf = 8
        Login = 9
        Log = 10
        Costumizavel = 11
    End Enum

    ''' <summary>
    ''' Button set requested by callers. The adapters below map it to WinForms MessageBoxButtons or
    ''' to a DialogResult array. YesNo also forces a modal box even when desktop mode is active.
    ''' </summary>
    Public Enum enumButtons
        AbortRetryIgnore = 1
        OK = 2
        OKCancel = 3
        RetryCancel = 4
        YesNo = 5
        YesNoCancel = 6
    End Enum

    ''' <summary>
    ''' MessageBox means a modal dialog and Desktop means an alert on ParentForm. Any other value,
    ''' including Log, only writes a log entry when a parent form exists and no unexpected-error
    ''' flag is set; with no parent form, the message still appears as a modal box.
    ''' </summary>
    Public Enum enumMessageMode
        MessageBox = 1
        Desktop = 2
        Log = 3
    End Enum

    ''' <summary>
    ''' Selects the 16x16 or 32x32 variant of the built-in images in GetImage.
    ''' </summary>
    Private Enum enumSize
        S16 = 1
        S32 = 2
    End Enum

#End Region

#Region "Dados"

    ''' <summary>
    ''' Used whenever no title is given: by Initialize, by the lazily created default instance and
    ''' by the main ShowMessage overload.
    ''' </summary>
    Private Shared Property DefaultTitle As String = "Lanletia"

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Caption used by the overloads that take no title. It is only assigned in the constructor,
    ''' and only when isInitialized is true.
    ''' </summary>
    Private Property Title As String = String.Empty

    Private Property IsInitialized As Boolean = False

    ''' <summary>
    ''' Channel used by overloads that take no mode argument; it is fixed at construction.
    ''' </summary>
    Private Property MessageMode As enumMessageMode

    ''' <summary>
    ''' The alert is configured once. AutoFormDelay is 4000 ms, the overload with a time argument
    ''' overrides it temporarily, and it is set back to 4000 after each desktop show. AllowHtmlText
    ''' is required because titles and messages are wrapped in b and br tags before display.
    ''' </summary>
    Private WithEvents AlertControl As New DevExpress.XtraBars.Alerter.AlertControl With {.AutoHeight = True,
                                                                                          .ShowPinButton = True,
                                                                                          .FormShowingEffect = AlertFormShowingEffect.SlideHorizontal,
                                                                                          .AutoFormDelay = 4000,
                                                                                          .AllowHotTrack = False,
                                                                                          .AllowHtmlText = True}
    ''' <summary>
    ''' Form that hosts desktop alerts and whose active MDI child drives the unexpected-situation
    ''' dialog. When it is Nothing, every message falls back to a modal box.
    ''' </summary>
    Private ParentForm As Form

    Public Delegate Sub ValidationErrorEventHandler(message As String)
    ''' <summary>
    ''' Raised with the final (possibly translated) text whenever the icon is Error or Exclamation,
    ''' and again inside the unexpected-situation branch. Subscribers can collect validation
    ''' feedback this way.
    ''' </summary>
    Public Event ValidationError As ValidationErrorEventHandler

#End Region

#Region "Construtor"

    ''' <summary>
    ''' Private so that instances come only from Initialize or the Instance getter; both pass True
    ''' for isInitialized.
    ''' </summary>
    Private Sub New(isInitialized As Boolean, title As String, messageMode As enumMessageMode, parentForm As Form)
        Me.IsInitialized = isInitialized
        Me.MessageMode = messageMode
        Me.ParentForm = parentForm
        If isInitialized Then
            Me.Title = title
        End If
    End Sub

#End Region

#Region "Singleton"

    ''' <summary>
    ''' When True, the unexpected-situation branch shows only a three-second auto-closing notice
    ''' instead of the full dialog with restart options.
    ''' </summary>
    Public Property EmValidacaoN0 As Boolean = False

    ''' <summary>
    ''' Replaces any stored instance, so calling this again changes the title, mode and parent form
    ''' for all later Instance users. A null or empty title becomes DefaultTitle.
    ''' </summary>
    Public Shared Sub Initialize(title As String, messageMode As enumMessageMode, parentForm As Form)
        If My.MySettings.Default.Context("MessageController") IsNot Nothing Then
            My.MySettings.Default.Context.Remove("MessageController")
        End If
        My.MySettings.Default.Context.Add("MessageController", New MessageController(True, IIf(String.IsNullOrEmpty(title), DefaultTitle, title), messageMode, parentForm))
    End Sub

    ''' <summary>
    ''' The instance is kept in the settings context under the key "MessageController", which acts
    ''' as a process-wide store. If Initialize was never called, the getter creates one in
    ''' MessageBox mode with no parent form, so every message is modal until Initialize runs.
    ''' </summary>
    Public Shared Property Instance As MessageController
        Get
            If My.MySettings.Default.Context("MessageController") Is Nothing Then
                My.MySettings.Default.Context.Add("MessageController", New MessageController(True, DefaultTitle, enumMessageMode.MessageBox, Nothing))
            End If
            Return My.MySettings.Default.Context("MessageController")
        End Get
        Set(value As MessageController)
            ' Assigning Nothing clears the slot; the next Get then creates a fresh default
            ' instance.
            My.MySettings.Default.Context("MessageController") = value
        End Set
    End Property

#End Region

#Region "Mostrar mensagens"

    Public Function ShowMessage(title As String, errors As BError) As DialogResult
        Return ShowMessage(title, errors, enumIcon.Error, Me.MessageMode)
    End Function

    Public Function ShowMessage(errors As BError) As DialogResult
        Return ShowMessage(Me.Title, errors, enumIcon.Error, Me.MessageMode)
    End Function

    Public Function ShowMessage(errors As BError, icon As enumIcon) As DialogResult
        Return ShowMessage(Me.Title, errors, icon, Me.MessageMode)
    End Function

    Public Function ShowMessage(errors As BError, icon As enumIcon, messageMode As enumMessageMode) As DialogResult
        Return ShowMessage(Me.Title, errors, icon, messageMode)
    End Function

    Public Function ShowMessage(title As String, errors As BError, icon As enumIcon) As DialogResult
        Return ShowMessage(title, errors, icon, Me.MessageMode)
    End Function

    ''' <summary>
    ''' Shows each category held by the BError separately, in a fixed order. Translation is already
    ''' done by GetErrormessage, so every call passes translate False. Warnings come first, then
    ''' system errors, then SQL errors. Question messages return the user's choice; otherwise the
    ''' result is Cancel if HasErrors() is true and OK if not.
    ''' </summary>
    Public Function ShowMessage(title As String, errors As BError, icon As enumIcon, messageMode As enumMessageMode) As DialogResult
        If errors.HasErrors(BError.enumErrorType.Warning) Then
            ' Warnings are shown with the Exclamation icon, which also raises ValidationError.
            ShowMessage(title, String.Join(vbNewLine, GetErrormessage(errors, BError.enumErrorType.Warning)), enumIcon.Exclamation, messageMode, False)
        End If

        If errors.HasErrors(BError.enumErrorType.System) Then
            ' The positional Nothing values become 0 for icon, buttons and mode, and the final
            ' True marks the message as unexpected. Trace with no parent form: the modal branch
            ' runs with details, and GetButtonsForDetails(0) falls to its default of Ignore, Yes
            ' and No with no system icon. Trace with a parent form: a desktop alert appears when
            ' UsaNovoEcraLogin is false; otherwise the unexpected-situation dialog appears.
            ShowMessage(DictionaryController.Instance.GetDictionaryValue("Lamentamos, mas ocorreu uma situação inesperada"),
                        DictionaryController.Instance.GetDictionaryValue("Na Lanletia, estamos prontos para lidar com qualquer situação imprevista como esta! Pode registar uma situação na área de comentários ou entrar em contacto connosco para o podermos ajudar!"),
                        String.Join(vbNewLine, GetErrormessage(errors, BError.enumErrorType.System)),
                        Nothing, Nothing, Nothing, False, False, Nothing, Nothing, True)
        End If

        If errors.HasErrors(BError.enumErrorType.SQLException) Then
            ' Same routing as the system-error case, with database-specific texts and the SQL
            ' error messages as details.
            ShowMessage(DictionaryController.Instance.GetDictionaryValue("Ocorreu um problema com o servidor de Base de Dados"),
                        DictionaryController.Instance.GetDictionaryValue("Ocorreu uma situação imprevista com o servidor de bases de dados, esta situação pode ocorrer por problemas de rede ou com o próprio servidor! Uma situação imprevista como esta deve ser em primeiro lugar analisada junto da equipa de TI, ou pode registar uma situação na área de comentários ou entrar em contacto connosco para o podermos ajudar!"),
                        String.Join(vbNewLine, GetErrormessage(errors, BError.enumErrorType.SQLException)),
                        Nothing, Nothing, Nothing, False, False, Nothing, Nothing, True)
        End If

        If errors.HasErrors(BError.enumErrorType.Question) Then
            ' A question always uses a modal box with the Question icon, and therefore YesNo
            ' buttons, so the caller gets a real Yes or No. When questions are present, the
            ' remaining categories are not shown.
            Return ShowMessage(title, String.Join(vbNewLine, GetErrormessage(errors, BError.enumErrorType.Question)), enumIcon.Question, enumMessageMode.MessageBox, False)
        Else
            If errors.HasErrors(BError.enumErrorType.Validate) Then
                ShowMessage(title, String.Join(vbNewLine, GetErrormessage(errors, BError.enumErrorType.Validate)), enumIcon.Warning, messageMode, False)
            End If
            ' Success text appears only when HasErrors() with no type argument reports nothing.
            ' This keeps a success message from showing next to failures.
            If errors.HasErrors(BError.enumErrorType.Success) AndAlso Not errors.HasErrors() Then
                ShowMessage(title, String.Join(vbNewLine, GetErrormessage(errors, BError.enumErrorType.Success)), enumIcon.Success, messageMode, False)
            End If
            If errors.HasErrors(BError.enumErrorType.Information) Then
                ShowMessage(title, String.Join(vbNewLine, GetErrormessage(errors, BError.enumErrorType.Information)), enumIcon.Information, messageMode, False)
            End If
            If errors.HasErrors() Then
                Return DialogResult.Cancel
            Else
                Return DialogResult.OK
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds one display string per error of the given type. The error's Message is looked up as a
    ''' translation key and used as the String.Format template. Each argument is passed through the
    ''' dictionary only when marked Translatable. Example: a template key with placeholder {0} and
    ''' one Translatable argument yields the translated template with the translated argument
    ''' inserted. The query is deferred and runs when String.Join enumerates it.
    ''' </summary>
    Private Shared Function GetErrormessage(errors As BError, errorType As BError.enumErrorType) As IEnumerable(Of String)
        Dim errorsMesss As List(Of Models.Error) = errors.GetErrorsAsStructure(errorType)
        'Apresenta erros de validação
        Return (From err In errorsMesss Select String.Format(
                                            DictionaryController.Instance.GetDictionaryValue(err.Message),
                                            (From x In err.Arguments Select If(x.ArgumentType = BError.enumArgType.Translatable, DictionaryController.Instance.GetDictionaryValue(x.Argument.ToString), x.Argument)).ToArray()))
    End Function

    Public Function ShowMessage(message As String, icon As enumIcon) As DialogResult
        Return ShowMessage(Me.Title, message, icon, Me.MessageMode)
    End Function

    Public Function ShowMessage(message As String, imagem As String, imagemDefault As Object, tempo As Integer, traduzMensagem As Boolean) As DialogResult

        ' Seconds become milliseconds, so tempo 10 gives a 10000 ms alert. The value is set back
        ' to 4000 only after a desktop alert is shown.
        Me.AlertControl.AutoFormDelay = tempo * 1000

        ' Uses the Costumizavel icon so the desktop branch loads the named image, falling back to
        ' imagemDefault.
        Return ShowMessage(Me.Title, message, Nothing, enumIcon.Costumizavel, enumButtons.OK, Me.MessageMode, traduzMensagem, imagem, imagemDefault)
    End Function

    Public Function ShowMessage(message As String, icon As enumIcon, translate As Boolean) As DialogResult
        Return ShowMessage(Me.Title, message, icon, Me.MessageMode, translate)
    End Function

    Public Function ShowMessage(message As String, icon As enumIcon, messageMode As enumMessageMode) As DialogResult
        Return ShowMessage(Me.Title, message, icon, messageMode)
    End Function

    Public Function ShowMessage(message As String, icon As enumIcon, messageMode As enumMessageMode, translate As Boolean) As DialogResult
        Return ShowMessage(Me.Title, message, icon, messageMode, translate)
    End Function

    Public Function ShowMessage(title As String, message As String, icon As enumIcon) As DialogResult
        Return ShowMessage(title, message, icon, Me.MessageMode)
    End Function


    Public Function ShowMessage(title As String, message As String, icon As enumIcon, translate As Boolean) As DialogResult
        Return ShowMessage(title, message, icon, Me.MessageMode, translate)
    End Function

    Public Function ShowMessage(title As String, message As String, details As String, icon As enumIcon) As DialogResult
        Return ShowMessage(title, message, details, icon, Me.MessageMode)
    End Function

    Public Function ShowMessage(title As String, message As String, details As String, icon As enumIcon, translate As Boolean) As DialogResult
        Return ShowMessage(title, message, details, icon, Me.MessageMode, translate)
    End Function

    Public Function ShowMessage(title As String, message As String, icon As enumIcon, messageMode As enumMessageMode) As DialogResult
        Return ShowMessage(title, message, Nothing, icon, messageMode)
    End Function

    Public Function ShowMessage(title As String, message As String, icon As enumIcon, messageMode As enumMessageMode, translate As Boolean) As DialogResult
        Return ShowMessage(title, message, Nothing, icon, messageMode, translate)
    End Function

    Public Function ShowMessage(title As String, message As String, details As String, icon As enumIcon, messageMode As enumMessageMode) As DialogResult
        Return ShowMessage(title, message, details, icon, messageMode, True)
    End Function

    Public Function ShowMessage(title As String, message As String, details As String, icon As enumIcon, messageMode As enumMessageMode, translate As Boolean) As DialogResult
        ' Question is the only icon that gets YesNo buttons; every other icon, including unlisted
        ' values, gets OK.
        Select Case icon
            Case enumIcon.Warning
                Return ShowMessage(title, message, details, icon, enumButtons.OK, messageMode, translate)
            Case enumIcon.Question
                Return ShowMessage(title, message, details, icon, enumButtons.YesNo, messageMode, translate)
            Case enumIcon.Error
                Return ShowMessage(title, message, details, icon, enumButtons.OK, messageMode, translate)
            Case enumIcon.Information
                Return ShowMessage(title, message, details, icon, enumButtons.OK, messageMode, translate)
            Case enumIcon.Exclamation
                Return ShowMessage(title, message, details, icon, enumButtons.OK, messageMode, translate)
            Case enumIcon.Success
                Return ShowMessage(title, message, details, icon, enumButtons.OK, messageMode, translate)
            Case Else
                Return ShowMessage(title, message, details, icon, enumButtons.OK, messageMode, translate)
        End Select
    End Function

    Public Function ShowMessage(message As String, icon As enumIcon, Buttons As enumButtons) As DialogResult
        Return ShowMessage(Me.Title, message, icon, Buttons, Me.MessageMode)
    End Function

    Public Function ShowMessage(message As String, icon As enumIcon, Buttons As enumButtons, translate As Boolean) As DialogResult
        Return ShowMessage(Me.Title, message, icon, Buttons, Me.MessageMode, translate)
    End Function

    Public Function ShowMessage(title As String, message As String, icon As enumIcon, Buttons As enumButtons) As DialogResult
        Return ShowMessage(title, message, icon, Buttons, Me.MessageMode)
    End Function

    Public Function ShowMessage(title As String, message As String, icon As enumIcon, Buttons As enumButtons, translate As Boolean) As DialogResult
        Return ShowMessage(title, message, icon, Buttons, Me.MessageMode, translate)
    End Function

    Public Function ShowMessage(title As String, message As String, icon As enumIcon, Buttons As enumButtons, messageMode As enumMessageMode) As DialogResult
        Return ShowMessage(title, message, Nothing, icon, Buttons, messageMode)
    End Function

    Public Function ShowMessage(title As String, message As String, icon As enumIcon, Buttons As enumButtons, messageMode As enumMessageMode, translate As Boolean) As DialogResult
        Return ShowMessage(title, message, Nothing, icon, Buttons, messageMode, translate)
    End Function

    Public Function ShowMessage(title As String, message As String, details As String, icon As enumIcon, butons As enumButtons, messageMode As enumMessageMode) As DialogResult
        Return ShowMessage(title, message, details, icon, butons, messageMode, True)
    End Function

    ''' <summary>
    ''' Both this overload and the one above with image parameters pass showCopyButton False; the
    ''' copy button is only reachable through overloads that take it explicitly.
    ''' </summary>
    Public Function ShowMessage(title As String, message As String, details As String, icon As enumIcon, butons As enumButtons, messageMode As enumMessageMode, translate As Boolean) As DialogResult
        Return ShowMessage(title, message, details, icon, butons, messageMode, False, translate)
    End Function

    Public Function ShowMessage(title As String, message As String, details As String, icon As enumIcon, butons As enumButtons, messageMode As enumMessageMode, translate As Boolean, imagem As String, imagemDefault As Object) As DialogResult
        Return ShowMessage(title, message, details, icon, butons, messageMode, False, translate, imagem, imagemDefault)
    End Function

    Public Function ShowMessage(title As String, message As String, details As String, icon As enumIcon, butons As enumButtons, messageMode As enumMessageMode, showCopyButton As Boolean, translate As Boolean) As DialogResult
        Return ShowMessage(title, message, details, icon, butons, messageMode, showCopyButton, translate, Nothing, Nothing)
    End Function

    Public Function ShowMessage(title As String, message As String, details As String, icon As enumIcon, butons As enumButtons, messageMode As enumMessageMode, showCopyButton As Boolean, translate As Boolean, imagem As String, imagemDefault As Object) As DialogResult
        Return ShowMessage(title, message, details, icon, butons, messageMode, showCopyButton, translate, imagem, imagemDefault, False)
    End Function

    Public Function ShowMessage(title As String, message As String, details As String, icon As enumIcon, butons As enumButtons, messageMode As enumMessageMode, showCopyButton As Boolean, translate As Boolean, imagem As String, imagemDefault As Object, algoInesperadoAconteceu As Boolean) As DialogResult

        ' An empty title becomes DefaultTitle before translation, so the default title is also
        ' looked up in the dictionary.
        If String.IsNullOrEmpty(title) Then
            title = DefaultTitle
        End If

        'Verificar se tem quebras de linha xpto{Chr(10)}xpto
        If Not IsNothing(message) AndAlso message.Contains("{Chr") Then
            ' Converts the literal placeholders "{Chr(10)}" and "{Chr(13)}" inside stored texts
            ' into real line feed and carriage return characters. The Contains check skips both
            ' Replace calls for texts without placeholders.
            message = message.Replace("{Chr(10)}", vbLf)
            message = message.Replace("{Chr(13)}", vbCr)
        End If
        If Not IsNothing(details) AndAlso details.Contains("{Chr") Then
            details = details.Replace("{Chr(10)}", vbLf)
            details = details.Replace("{Chr(13)}", vbCr)
        End If

        'Traduzir
        If translate Then
            ' Translation happens before the ValidationError event and before the HTML wrapping,
            ' so subscribers receive translated plain text.
            title = DictionaryController.Instance.GetDictionaryValue(title)
            message = DictionaryController.Instance.GetDictionaryValue(message)
            details = DictionaryController.Instance.GetDictionaryValue(details)
        End If

        'Devolver os erros para a validação
        If icon = enumIcon.Exclamation OrElse icon = enumIcon.Error Then
            ' Icons other than Error and Exclamation never raise the event here; the
            ' unexpected-error path with icon 0 raises it later in its own branch.
            RaiseEvent ValidationError(message)
        End If

        'Se não houver desktop usa sempre popups
        If Me.ParentForm Is Nothing OrElse messageMode = enumMessageMode.MessageBox OrElse butons = enumButtons.YesNo Then

            ' Entered when there is no ParentForm, when MessageBox mode is requested, or when
            ' YesNo buttons are needed, because a desktop alert cannot return Yes or No. Next
            ' comes the desktop branch. Then the unexpected-situation dialog runs when
            ' algoInesperadoAconteceu is set. Any other case only logs the message as an Exception
            ' and returns OK.
            If String.IsNullOrEmpty(title) Then
                title = String.Empty
            End If

            Dim winMessage As DevExpress.XtraEditors.XtraMessageBoxArgs

            'Messagebox to show the details
            If Not String.IsNullOrEmpty(details) Then

                ' Details get a custom dialog with a hidden, expandable text panel; without
                ' details, a plain XtraMessageBox call is used.
                winMessage = New DevExpress.XtraEditors.XtraMessageBoxArgs() With {
            .Text = message}

                ' Pads the caption to at least 40 characters; longer titles are left unchanged.
                winMessage.Caption = title.PadRight(40)
                ' Ignore is always the first button in this array and serves as the "Detalhes"
                ' toggle. Example: OK becomes Ignore followed by OK.
                winMessage.Buttons = GetButtonsForDetails(butons)

                winMessage.Icon = GetSystemIcon(icon)

                ' AbortRetryIgnore keeps Ignore as a real choice, so no details toggle is attached
                ' and the panel stays unreachable.
                If butons <> enumButtons.AbortRetryIgnore Then
                    AddHandler DirectCast(winMessage, XtraMessageBoxArgs).Showing,
                    Sub(ss As Object, ee As XtraMessageShowingArgs)
                        ' Runs while the dialog form is being built. The panel starts hidden and
                        ' is docked to the bottom, so showing it only adds height under the
                        ' existing content.
                        Dim painelDetalhes As DevExpress.XtraEditors.PanelControl = New DevExpress.XtraEditors.PanelControl()
                        painelDetalhes.BorderStyle = Controls.BorderStyles.NoBorder
                        painelDetalhes.Visible = False
                        painelDetalhes.Dock = System.Windows.Forms.DockStyle.Bottom
                        ' Line feeds become CR LF pairs so the read-only memo breaks lines where
                        ' the text contains bare line feeds.
                        Dim memoDetalhes As New DevExpress.XtraEditors.MemoEdit With {.Text = details.Replace(vbLf, vbCrLf), .Dock = DockStyle.Fill, .ReadOnly = True}
                        painelDetalhes.Controls.Add(memoDetalhes)
                        ee.Form.Controls.Add(painelDetalhes)

                        'Details har button --------------
                        If ee.Buttons(DialogResult.Ignore) IsNot Nothing Then
                            ' Relabels the Ignore button. Its DialogResult becomes None, so
                            ' clicking it no longer closes the dialog.
                            ee.Buttons(DialogResult.Ignore).Text = DictionaryController.Instance.GetDictionaryValue("Detalhes")
                            ee.Buttons(DialogResult.Ignore).DialogResult = DialogResult.None
                        End If

                        'aumentar o tamanho de forma a caberem os rtextbox
                        Dim top As Integer?

                        ' The button is looked up under DialogResult.None, the result just given
                        ' to the details button. Each click toggles the panel and resizes the
                        ' form.
                        If ee.Buttons(DialogResult.None) IsNot Nothing Then
                            AddHandler ee.Buttons(DialogResult.None).Click,
                                Sub(ss2 As Object, ee2 As EventArgs)
                                    ee.Form.SuspendLayout()
                                    painelDetalhes.Visible = Not painelDetalhes.Visible

                                    ' The button top is captured once, on the first click, from
                                    ' the first button found in DialogResult enum order. Later
                                    ' clicks reuse it, so buttons stay in place whatever the form
                                    ' height.
                                    If Not top.HasValue Then
                                        For Each v As DialogResult In System.Enum.GetValues(GetType(DialogResult))
                                            If ee.Buttons(v) IsNot Nothing Then
                                                top = ee.Buttons(v).Top
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    ' Height changes by the memo's own height. Example: a
                                    ' 200-pixel form with a 100-pixel memo becomes 300 when opened
                                    ' and returns to 200 when closed.
                                    If painelDetalhes.Visible Then
                                        ee.Form.Size = New Drawing.Size(ee.Form.Size.Width, ee.Form.Size.Height + memoDetalhes.Height)
                                    Else
                                        ee.Form.Size = New Drawing.Size(ee.Form.Size.Width, ee.Form.Size.Height - memoDetalhes.Height)
                                    End If

                                    ee.Form.ResumeLayout()

                                    ' Because the panel is docked at the bottom, resizing would
                                    ' move the buttons. Every button is put back at the captured
                                    ' top, or at 100 if none was found.
                                    For Each i As DialogResult In System.Enum.GetValues(GetType(DialogResult))
                                        If ee.Buttons(i) IsNot Nothing Then
                                            If top.HasValue Then
                                                ee.Buttons(i).Top = top
                                            Else
                                                ee.Buttons(i).Top = 100
                                            End If
                                        End If
                                    Next

                                End Sub
                        End If

                        '------------------------------------
                    End Sub
                End If

                ' Returns the DialogResult of the button that closed the dialog; the details
                ' toggle cannot close it because its result is None.
                Return DevExpress.XtraEditors.XtraMessageBox.Show(winMessage)

            Else
                ' No details: a standard message box with mapped buttons and icon, so callers get
                ' the usual WinForms DialogResult values.
                Return DevExpress.XtraEditors.XtraMessageBox.Show(message, title.PadRight(40), GetmessageBoxButtons(butons), GetMessageBoxIcon(icon))
            End If

        ElseIf messageMode = enumMessageMode.Desktop OrElse (algoInesperadoAconteceu AndAlso Not AuthenticationController.Instance.UsaNovoEcraLogin) Then

            ' Desktop branch. It runs in Desktop mode, or for unexpected errors when
            ' UsaNovoEcraLogin is false. ParentForm is never Nothing here, because that case was
            ' taken by the modal branch.
            Dim im As Image = Nothing

            ' A custom image is looked up by name first. If none is found, imagemDefault is used,
            ' but only when it is an Icon, converted to a bitmap; otherwise the alert has no
            ' image.
            If icon = enumIcon.Costumizavel Then
                im = UtilidadesImagem.GetDevExpressIcone(BUtils.ACStr(imagem), CType(3, DevExpress.Utils.Design.ImageType), CType(2, DevExpress.Utils.Design.ImageSize))
                If im Is Nothing Then
                    Dim ic As System.Drawing.Icon = TryCast(imagemDefault, System.Drawing.Icon)
                    If ic IsNot Nothing Then
                        im = ic.ToBitmap
                    End If
                End If
            Else
                im = GetImage(icon)
            End If

            ' Alert text is HTML, so the title is bolded and the message is padded with line
            ' breaks.
            title = $"<b>{title}</b>"
            message = $"<br>{message}<br> "

            Dim info As AlertInfo
            If im Is Nothing Then
                ' The details text travels in Tag. BeforeFormShow adds a details button when Tag
                ' is set, and ButtonClick shows the full text from it.
                info = New AlertInfo(title, message) With {.Tag = details}
            Else
                info = New AlertInfo(title, message, im) With {.Tag = details}
            End If

            'solução para garantir que o texto não é branco caso tema preto
            RemoveHandler AlertControl.BeforeFormShow, AddressOf AlertControl_SetOpacity
            ' The remove-then-add pair keeps exactly one subscription across repeated calls. This
            ' handler is attached after the Handles handler, so it runs later and its 0.9 opacity
            ' replaces the 1 set there.
            AddHandler AlertControl.BeforeFormShow, AddressOf AlertControl_SetOpacity

            ' Success alerts appear at the top right and all others at the bottom right.
            AlertControl.FormLocation = DefineAlertControlLocation(icon)
            ' Clears the buttons from the previous alert; the copy button is added again only when
            ' requested.
            AlertControl.Buttons.Clear()

            ' The copy button is named with copybtn, so BeforeFormShow keeps it and ButtonClick
            ' recognises it.
            If showCopyButton Then
                'Usar para copiar o erro completoKeyCode
                Dim copybutton As New DevExpress.XtraBars.Alerter.AlertButton(IconController.Instance.GetIcon("Copy", CType(1, DevExpress.Utils.Design.ImageType), IconController.enumIconSize.Medium)) With {.Hint = DictionaryController.Instance.GetDictionaryValue("Copiar"),
                                                                                                                             .Name = copybtn}
                AlertControl.Buttons.Add(copybutton)
            End If

            Try
                ' The alert must be shown on the parent form's UI thread. From another thread,
                ' BeginInvoke queues the show and returns at once, so this method returns OK
                ' before the alert is visible.
                If ParentForm.InvokeRequired Then
                    ParentForm.BeginInvoke(Sub()
                                               AlertControl.Show(ParentForm, info)
                                               ' Sets the delay back after showing, so a duration
                                               ' from the time-based overload applies to one alert
                                               ' only.
                                               AlertControl.AutoFormDelay = 4000
                                           End Sub)
                Else
                    AlertControl.Show(ParentForm, info)
                    AlertControl.AutoFormDelay = 4000
                End If
            Catch ex As Exception
                BError.LogSystemError(ex)
            End Try

            ' Desktop alerts are not modal, so the result is always OK whatever the user does.
            Return DialogResult.OK

        ElseIf algoInesperadoAconteceu Then

            'Does not need to be Invoked, only UI Adjustments. Also, the MB always shows up in the same thread anyway.
            RaiseEvent ValidationError(message)

            ' Unexpected-situation branch, reached when a parent form exists and the new login
            ' screen is in use. The technical details are only logged; the user sees the friendly
            ' message.
            If details IsNot Nothing Then
                'Só faz o registo
                BError.LogSystemError(details)
            End If

            Dim winMessage As New DevExpress.XtraEditors.XtraMessageBoxArgs() With {
                       .Text = message}
            winMessage.Caption = title
            ' The three results are bound to the HTML template's actions. Yes reopens the module,
            ' No restarts the application, and Cancel closes the dialog.
            winMessage.Buttons = {DialogResult.Cancel, DialogResult.Yes, DialogResult.No}
            ' Each placeholder token in the embedded template is replaced with a translated label
            ' before the template is assigned.
            winMessage.HtmlTemplate.Template = My.Resources.AlgoInesperadoAconteceu_html.Replace("@Cancelar", DictionaryController.Instance.GetDictionaryValue("Cancelar")) _
                                                                                        .Replace("@ReiniciarAplicacao", DictionaryController.Instance.GetDictionaryValue("Reiniciar aplicação")) _
                                                                                        .Replace("@ReiniciarModulo", DictionaryController.Instance.GetDictionaryValue("Reiniciar módulo")) _
                                                                                        .Replace("@RegistarSituacao", DictionaryController.Instance.GetDictionaryValue("Registar nova situação"))
            winMessage.HtmlTemplate.Styles = My.Resources.AlgoInesperadoAconteceu_css
            winMessage.ImageOptions.SvgImage = DevExpress.Images.ImageResourceCache.Default.GetSvgImageById("security_warningcircled1")
            ' The restart actions need the active MDI child as an IFormGeral. Without one, nothing
            ' is shown and Cancel is returned.
            Dim currentForm = TryCast(Me.ParentForm.ActiveMdiChild, IFormGeral)
            If currentForm Is Nothing Then
                Return DialogResult.Cancel
            End If

            ' The comments screen is created by class and assembly name at run time, so this
            ' library holds no compile-time reference to the shell assembly.
            Dim registarSituacao = New Factory(Of IRegistarSituacao) _
                    With {.Class = "Lanletia.QuavaTia.Shell.Views.Comentarios.RegistarSituacao",
                          .Assembly = "Lanletia.QuavaTia.Shell"}

            Dim registarSituacaoFormInstance As IRegistarSituacao = registarSituacao.CreateIntance()

            ' Only a left click on the template element with id "link" opens the registration
            ' screen, using the current form's connection string and the logged-in user's email.
            AddHandler winMessage.HtmlElementMouseClick,
                Sub(sender As Object, e As DxHtmlElementMouseEventArgs)
                    If (e.Button = MouseButtons.Left AndAlso e.ElementId.Equals("link")) Then
                        registarSituacaoFormInstance.AbreEcraRegistarSituacao(currentForm.ConnectionString, BUtils.ACStr(AuthenticationController.Instance.Profile.Email))
                    End If
                End Sub

            ' When EmValidacaoN0 is False, the full dialog is shown and its result triggers a
            ' restart action before being returned.
            If Not EmValidacaoN0 Then
                Dim d As DialogResult = DevExpress.XtraEditors.XtraMessageBox.Show(winMessage)

                Select Case d
                    Case DialogResult.Yes
                        ' Yes closes the active module window, then reopens the same module with
                        ' its original entry parameters.
                        If (currentForm IsNot Nothing) Then
                            ParentForm.ActiveMdiChild.Close()
                            currentForm.AbreModuloTaskWithParam(currentForm.NomeModulo, currentForm.ParEntrada)
                        End If
                    Case DialogResult.No
                        ' No starts a new copy of the application and ends this process.
                        ReiniciaAplicacao(currentForm.NomeUtilizador, currentForm.BaseDadosDescricao, currentForm.ConnectionString)
                End Select

                Return d
            Else
                ' A fresh args object replaces the prepared dialog, so the HTML template and link
                ' handler are not used in this mode.
                winMessage = New DevExpress.XtraEditors.XtraMessageBoxArgs()
                winMessage.Caption = "Validação N0"
                winMessage.Text = "Validação N0. Este aviso vai fechar em 3 segundos"
                winMessage.Buttons = {DialogResult.Cancel} 'Necessário para preencher o X
                ' Closes on its own after 3000 ms, with the countdown shown on the default button.
                winMessage.AutoCloseOptions = New AutoCloseOptions() With {.Delay = 3000, .ShowTimerOnDefaultButton = True}
                Return DevExpress.XtraEditors.XtraMessageBox.Show(winMessage)
            End If

        Else
            'Só faz o registo
            BError.LogSystemError(New Exception(message))
        End If

        Return DialogResult.OK

    End Function

    ''' <summary>
    ''' Builds the button list for the details dialog. Ignore always comes first so the Showing
    ''' handler can turn it into the details toggle. Unknown values, such as 0 from the
    ''' unexpected-error calls, get Ignore, Yes and No.
    ''' </summary>
    Private Shared Function GetButtonsForDetails(buttons As enumButtons) As DialogResult()
        Select Case buttons
            Case enumButtons.AbortRetryIgnore
                Return New DialogResult() {DialogResult.Ignore, DialogResult.Abort, DialogResult.Retry}
            Case enumButtons.OK
                Return New DialogResult() {DialogResult.Ignore, DialogResult.OK}
            Case enumButtons.OKCancel
                Return New DialogResult() {DialogResult.Ignore, DialogResult.OK, DialogResult.Cancel}
            Case enumButtons.RetryCancel
                Return New DialogResult() {DialogResult.Ignore, DialogResult.Retry, DialogResult.Cancel}
            Case enumButtons.YesNo
                Return New DialogResult() {DialogResult.Ignore, DialogResult.Yes, DialogResult.No}
            Case enumButtons.YesNoCancel
                Return New DialogResult() {DialogResult.Ignore, DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
            Case Else
                Return New DialogResult() {DialogResult.Ignore, DialogResult.Yes, DialogResult.No}
        End Select
    End Function

    ''' <summary>
    ''' Chooses the alert's screen corner: only Success goes to the top right.
    ''' </summary>
    Private Function DefineAlertControlLocation(icon As enumIcon) As AlertFormLocation
        Select Case icon
            Case enumIcon.Success
                Return AlertFormLocation.TopRight
            Case Else
                Return AlertFormLocation.BottomRight
        End Select

    End Function

#Region "Adapters"

    ''' <summary>
    ''' Maps the local button enum to WinForms values; unknown values become OK.
    ''' </summary>
    Private Function GetmessageBoxButtons(buttons As enumButtons) As MessageBoxButtons

        Select Case buttons
            Case enumButtons.AbortRetryIgnore
                Return MessageBoxButtons.AbortRetryIgnore
            Case enumButtons.OK
                Return MessageBoxButtons.OK
            Case enumButtons.OKCancel
                Return MessageBoxButtons.OKCancel
            Case enumButtons.RetryCancel
                Return MessageBoxButtons.RetryCancel
            Case enumButtons.YesNo
                Return MessageBoxButtons.YesNo
            Case enumButtons.YesNoCancel
                Return MessageBoxButtons.YesNoCancel
            Case Else
                Return MessageBoxButtons.OK
        End Select

    End Function

    ''' <summary>
    ''' Success has no WinForms counterpart and is shown as Asterisk; unlisted icons show no icon.
    ''' </summary>
    Private Function GetMessageBoxIcon(icon As enumIcon) As MessageBoxIcon

        Select Case icon
            Case enumIcon.Warning
                Return MessageBoxIcon.Warning
            Case enumIcon.Question
                Return MessageBoxIcon.Question
            Case enumIcon.Error
                Return MessageBoxIcon.Error
            Case enumIcon.Information
                Return MessageBoxIcon.Information
            Case enumIcon.Exclamation
                Return MessageBoxIcon.Exclamation
            Case enumIcon.Success
                Return MessageBoxIcon.Asterisk
            Case Else
                Return MessageBoxIcon.None
        End Select

    End Function

    ''' <summary>
    ''' Icon for the details dialog. Success reuses the Information icon, and unlisted values,
    ''' including Details, Costumizavel and 0, return Nothing.
    ''' </summary>
    Private Function GetSystemIcon(icon As enumIcon) As System.Drawing.Icon

        Select Case icon
            Case enumIcon.Warning
                Return SystemIcons.Warning
            Case enumIcon.Question
                Return SystemIcons.Question
            Case enumIcon.Error
                Return SystemIcons.Error
            Case enumIcon.Information
                Return SystemIcons.Information
            Case enumIcon.Exclamation
                Return SystemIcons.Exclamation
            Case enumIcon.Success
                Return SystemIcons.Information
            Case Else
                Return Nothing
        End Select

    End Function

    Private Function GetImage(icon As enumIcon) As System.Drawing.Image
        Return GetImage(icon, enumSize.S32)
    End Function

    ''' <summary>
    ''' Builds a path under "office2013" from the icon category and the size suffix. Example: Error
    ''' at S32 gives "office2013/actions/cancel_32x32.png". Costumizavel and unknown values return
    ''' Nothing, which leaves the alert without an image.
    ''' </summary>
    Private Function GetImage(icon As enumIcon, size As enumSize) As System.Drawing.Image

        Dim str As String = "32x32"

        If size = enumSize.S16 Then
            str = "16x16"
        End If

        Dim path As String

        Select Case icon
            Case enumIcon.Error
                path = $"office2013/actions/cancel_{str}.png"
            Case enumIcon.Information
                path = $"office2013/support/info_{str}.png"
            Case enumIcon.Question
                path = $"office2013/support/question_{str}.png"
            Case enumIcon.Warning
                path = $"office2013/support/suggestion_{str}.png"
            Case enumIcon.Exclamation
                path = $"office2013/programming/forcetesting_{str}.png"
            Case enumIcon.Success
                path = $"office2013/actions/apply_{str}.png"
            Case enumIcon.Details
                path = $"office2013/programming/scripts_{str}.png"
            Case enumIcon.NotIf
                path = $"office2013/mail/newmail_{str}.png"
            Case enumIcon.Login
                path = $"office2013/people/customer_{str}.png"
            Case enumIcon.Log
                path = $"office2013/actions/insert_{str}.png"
            Case Else
                Return Nothing
        End Select

        Return SyncImageWrapper.GetImage(path)

    End Function

#End Region

#End Region

#Region "Script Alert Control"

    ''' <summary>
    ''' Runs before each alert form appears. Opacity 1 is replaced later by AlertControl_SetOpacity,
    ''' which is attached afterwards.
    ''' </summary>
    Private Sub AlertControl_BeforeFormShow(ByVal sender As Object, ByVal e As AlertFormEventArgs) Handles AlertControl.BeforeFormShow
        e.AlertForm.OpacityLevel = 1
        ' Widens the alert by half; for example, a width of 300 becomes 450.
        e.AlertForm.Width = e.AlertForm.Width * 1.5

        ' The loop walks backwards so RemoveAt does not shift indexes that are still to be
        ' visited. It removes any details button left from an earlier alert and keeps the copy
        ' button.
        If AlertControl.Buttons.Count > 0 Then
            'Remover os botões todos exceto o copy
            For i = AlertControl.Buttons.Count - 1 To 0 Step -1
                If Not AlertControl.Buttons(i).Name = copybtn Then
                    AlertControl.Buttons.RemoveAt(i)
                End If
            Next
        End If

        ' The details button's Name holds the details text itself. Any button not named with
        ' copybtn is treated as a details button in ButtonClick.
        If e.AlertForm.Info.Tag IsNot Nothing Then
            AlertControl.Buttons.Add(New DevExpress.XtraBars.Alerter.AlertButton() With {.Image = GetImage(enumIcon.Details, enumSize.S16),
                                                                                         .Name = CType(e.AlertForm.Info.Tag, String),
                                                                                         .Hint = My.Resources.Errors.MoreDetails})
        End If
    End Sub

    ''' <summary>
    ''' Attached from the desktop branch after the Handles handler, so 0.9 is the final opacity for
    ''' each alert.
    ''' </summary>
    Private Sub AlertControl_SetOpacity(sender As Object, e As AlertFormEventArgs)
        e.AlertForm.OpacityLevel = 0.9
    End Sub

    ''' <summary>
    ''' The copy button places the alert text on the clipboard with tags removed: the non-greedy
    ''' pattern strips each tag, so "&lt;br&gt;text&lt;br&gt; " becomes "text ". Only Info.Text is
    ''' copied, not the caption.
    ''' </summary>
    Private Sub AlertControl_ButtonClick(ByVal sender As Object, ByVal e As AlertButtonClickEventArgs) Handles AlertControl.ButtonClick
        Select Case e.ButtonName
            Case copybtn
                'Colocar na área de transferência

                My.Computer.Clipboard.SetText(Regex.Replace(e.Info.Text, "<.*?>", String.Empty))

            ' Every other button opens the full details text, held in Tag, through the general
            ' ShowMessage. Translation is turned off because the text was already translated, and
            ' the instance's own mode is used.
            Case Else
                'Mostrar a mensagem messageBox FullMessage
                ShowMessage(e.Info.Caption, CStr(e.Info.Tag), enumIcon.Details, False)
        End Select
    End Sub

#End Region

    Private Function Desincriptar(value As String) As String
        Dim ambSecurity As New Cryptography.RalraVan()
        Dim workType As Cryptography.RalraVan.WorkType = Cryptography.RalraVan.WorkType.Encrypt
        Return ambSecurity.SecureData(value, workType, Cryptography.RalraVan.EncType.mineToPhone)
    End Function

    ''' <summary>
    ''' Wraps the database description in double quotes so a value with spaces reaches the new
    ''' process as one argument.
    ''' </summary>
    Private Sub ReiniciaAplicacao(nomeUtilizador As String, baseDadosDescricao As String, conexao As String)
        baseDadosDescricao = """" & baseDadosDescricao & """"
        ' Starts the same executable with the user, the special password flag and the database, so
        ' the new instance can log in again.
        Process.Start(Application.ExecutablePath, $"-u:{nomeUtilizador} -gm:{Lanletia.Shared.Libraries.Authentication.Profile.SpecialPass}_false -d:{baseDadosDescricao} ")
        ' Ends the current process immediately with exit code 0; no code after the restart request
        ' runs, including the caller's remaining handling.
        Environment.Exit(0)
    End Sub

End Class
