' Provides a base popup form whose lifecycle overrides connect shared services to derived dialogs.
' OnLoad makes the form resizable and starts spell checking. It also sets up screen layouts and
' advanced paste when the first child control is a LayoutControl, and may start voice-activated
' transcription. OnShown translates the form and binds behaviors to its controls, and OnClosed
' stops hotkey dictation and releases the layout service, spell checker and dictionary module. The
' Ctrl+Alt+Y key release starts or stops dictation, and a red glow with a title suffix shows that
' the form is listening.
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries
Imports DevExpress.Utils.Behaviors
Imports DevExpress.XtraSpellChecker
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors.Repository
Imports RalraVan.CommonComponents.Extensions

Public Class APopUpForm
    ''' <summary>
    ''' Created in OnLoad only when the first control is a LayoutControl and screen layouts are
    ''' enabled; OnClosed disposes its layouts and resets it, so it is Nothing before load and after
    ''' close.
    ''' </summary>
    Private servicoLayoutsForm As LayoutFormularioServico = Nothing

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.KeyPreview = True
        Me.ShowIcon = False
        Me.MinimizeBox = False
        ' The DesignMode guard leaves placement to the designer; at runtime the form opens
        ' centered on the screen.
        If Me.DesignMode = False Then
            Me.StartPosition = FormStartPosition.CenterScreen
        End If
    End Sub

    Public Sub AdjustToSearchSize(ByVal SizeToDecrease As Integer)
        ' Passes the shrink amount to AjustarTamanhoPopup with CenterParent placement, then
        ' recenters on the owner explicitly.
        Me.AjustarTamanhoPopup(SizeToDecrease, FormStartPosition.CenterParent)
        Me.CenterToParent()
    End Sub

    Public Sub AdjustToSearchSize()
        ' Default shrink amount of 200.
        Me.AdjustToSearchSize(200)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        MyBase.OnShown(e)
        ' Runs on Shown, which follows OnLoad, so spell checking and layouts are already set up
        ' when translation and behavior binding happen.
        If Me.DesignMode = False Then
            If DictionaryController.Instance.HasTranslationData = True Then
                Me.FormTranslation()
            End If
            ' Método para percorrer campos toFindKeyWords e aplica a cada um eles o evento bind geral
            InteligenciaArtificialServico.PercorreControlos(Me.BehaviorManager1, Me)
        End If
    End Sub

    Protected Overrides Sub OnClosed(e As EventArgs)
        ' Only dictation started by the hotkey is stopped on close; voice-activated mode is not
        ' stopped here.
        If (AzureServices.Instance IsNot Nothing AndAlso AzureServices.Instance.isTranscricaoIniciada AndAlso AzureServices.Instance.TipoTranscricao = AzureServices.EnumTipoTranscricao.IniciarComAF9) Then
            AzureServices.Instance.PararTranscricao()
        End If

        ' Mirrors the OnLoad condition plus the layouts flag, and the Nothing check skips disposal
        ' when no service was created.
        If (Me.Controls IsNot Nothing AndAlso Me.Controls.Count > 0) Then 'Verifica se tem controlos
            If (Me.Controls(0) IsNot Nothing) Then 'Verificar se o primeiro controlo existe
                If (TypeOf Me.Controls(0) Is DevExpress.XtraLayout.LayoutControl) _
                    AndAlso AuthenticationController.Instance IsNot Nothing _
                    AndAlso AuthenticationController.Instance.Profile IsNot Nothing _
                    AndAlso AuthenticationController.Instance.UsaSistemaLayoutsEcra = True Then
                    If servicoLayoutsForm IsNot Nothing Then
                        servicoLayoutsForm.DisposeLayoutsEcra(CType(Me.Controls(0), DevExpress.XtraLayout.LayoutControl))
                        servicoLayoutsForm = Nothing
                    End If
                End If
            End If
        End If

        ' Spell checker and dictionary module are released before the base call, so Closed event
        ' handlers run after they are gone.
        Call VerificacaoOrtograficaServico.DisposeVerificacaoOrtografica(Me.SpellChecker1)
        DictionaryController.Instance.FechaModulo(Me)
        MyBase.OnClosed(e)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Applied after the base load, so every popup ends up sizable and maximizable whatever the
        ' designer set.
        Me.MaximizeBox = True
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable

        If Me.DesignMode = False Then
            Call VerificacaoOrtograficaServico.IniciaVerificacaoOrtografica(Me.SpellChecker1, Me)

            ' Only Controls(0) is examined; a LayoutControl anywhere else gets no layouts and no
            ' advanced paste.
            If (Me.Controls IsNot Nothing AndAlso Me.Controls.Count > 0) Then 'Verifica se tem controlos
                If (Me.Controls(0) IsNot Nothing) Then 'Verificar se o primeiro controlo existe
                    If (TypeOf Me.Controls(0) Is DevExpress.XtraLayout.LayoutControl) _
                        AndAlso AuthenticationController.Instance IsNot Nothing _
                        AndAlso AuthenticationController.Instance.Profile IsNot Nothing Then

                        If AuthenticationController.Instance.UsaSistemaLayoutsEcra = True Then
                            ' The layout key joins assembly name and form name, e.g. assembly
                            ' Ralra.Forms with form FrmCliente gives Ralra.Forms_FrmCliente,
                            ' keeping same-named forms in different assemblies apart.
                            servicoLayoutsForm = New LayoutFormularioServico(AuthenticationController.Instance.Profile.Database.ConnectionString,
                                    AuthenticationController.Instance.Profile.UserId,
                                    String.Format("{0}_{1}", Reflection.Assembly.GetAssembly(Me.GetType()).GetName().Name, Me.Name),
                                    LayoutManager.UtilizadorEAdmin(AuthenticationController.Instance.Profile.Database.ConnectionString, AuthenticationController.Instance.Profile.UserId))
                            servicoLayoutsForm.ConfiguraLayoutsEcra(CType(Me.Controls(0), DevExpress.XtraLayout.LayoutControl))
                        End If

                        ' Advanced paste needs only the LayoutControl and a profile, not the
                        ' layouts flag.
                        Call InteligenciaArtificialServico.AtivaColarAvancado(Me.BehaviorManager1, CType(Me.Controls(0), DevExpress.XtraLayout.LayoutControl))
                    End If
                End If
            End If


            ' Voice-activated mode starts listening at load, while hotkey mode waits for
            ' Ctrl+Alt+Y in the KeyUp handler.
            If (AzureServices.Instance IsNot Nothing AndAlso AzureServices.Instance.Configurado AndAlso AzureServices.Instance.TipoTranscricao = AzureServices.EnumTipoTranscricao.AtivarPorVoz) Then
                AzureServices.Instance.IniciarTranscricao(Me)
            End If
        End If
    End Sub

    Private _State As Boolean = True
    Public Property State() As Boolean
        Get
            Return _State
        End Get
        Set(ByVal value As Boolean)
            _State = value
        End Set
    End Property


    Private _FormAnterior As Object = Nothing
    Public Property FormAnterior() As Object
        Get
            Return _FormAnterior
        End Get
        Set(ByVal value As Object)
            _FormAnterior = value
        End Set
    End Property

    Private _Traduzir As Boolean = True
    Public Property Traduzir() As Boolean
        Get
            Return _Traduzir
        End Get
        Set(ByVal value As Boolean)
            _Traduzir = value
        End Set
    End Property

    Private _Mode As BUtils.enumMode
    Public Property Mode() As BUtils.enumMode
        Get
            Return _Mode
        End Get
        Set(ByVal value As BUtils.enumMode)
            _Mode = value
            ' Add or Update makes State True and any other mode makes it False; a later direct
            ' assignment to State holds until Mode is set again.
            If Mode = BUtils.enumMode.Add Or Mode = BUtils.enumMode.Update Then
                Me.State = True
            Else
                Me.State = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' OnShown calls this only when the dictionary has translation data; Traduzir lets a derived
    ''' form opt out.
    ''' </summary>
    Overridable Sub FormTranslation()
        If Me.Traduzir Then
            DictionaryController.Instance.TranslateForm(Me)
        End If
    End Sub

    ''' <summary>
    ''' Empty hooks, like FillFields and LoadFields below, for derived forms to override.
    ''' </summary>
    Overridable Sub FieldsState()

    End Sub

    Overridable Sub FillFields()

    End Sub

    Overridable Sub LoadFields()

    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        ' Runs after each message the base processes, so in voice-activated mode the service is
        ' told this is the current form whenever it handles any message.
        MyBase.WndProc(msg)
        If (AzureServices.Instance IsNot Nothing AndAlso AzureServices.Instance.Configurado AndAlso AzureServices.Instance.TipoTranscricao = AzureServices.EnumTipoTranscricao.AtivarPorVoz) Then
            Call AzureServices.Instance.AtualizaFormularioAtual(Me)
        End If
    End Sub

    ''' <summary>
    ''' Toggles voice listening only when a transcription session already exists, and the visual cue
    ''' follows the new state; with no instance or no session nothing happens.
    ''' </summary>
    Private Sub AtualizaServicoAzure()
        If AzureServices.Instance IsNot Nothing AndAlso AzureServices.Instance.isTranscricaoIniciada Then

            If AzureServices.Instance.transcricaoPorVozAtiva Then

                AzureServices.Instance.PararTranscricaoVoz()
                DesativaTranscricaoVisual()

            Else

                AzureServices.Instance.IniciaTranscricaoVoz()
                AtivaTranscricaoVisual()

            End If
        End If

    End Sub

    Private Sub AtivaTranscricaoVisual()
        ' The current border effect and glow colors are captured before the red glow so
        ' DesativaTranscricaoVisual can put them back.
        EfeitoBordaOriginal = Me.FormBorderEffect
        CorGlowAtivaOriginal = Me.ActiveGlowColor
        CorGlowInativaOriginal = Me.InactiveGlowColor
        Me.FormBorderEffect = DevExpress.XtraEditors.FormBorderEffect.Glow
        Me.ActiveGlowColor = Color.Red
        Me.InactiveGlowColor = Color.Red

        ' The title is saved before the listening suffix is appended, so it can be restored later.
        ' DesativaTranscricaoVisual restores the title and the saved border effect.
        TextoOriginal = Me.Text

        ' The suffix text goes through the dictionary lookup, so it follows the current
        ' translation.
        Me.Text = $"{Me.Text} ({DictionaryController.Instance.GetDictionaryValue("A ouvir ...")}🎙️🔊)"
    End Sub

    Private TextoOriginal As String = String.Empty
    Private EfeitoBordaOriginal As DevExpress.XtraEditors.FormBorderEffect?
    Private CorGlowAtivaOriginal As Color
    Private CorGlowInativaOriginal As Color

    Private Sub DesativaTranscricaoVisual()
        If Not String.IsNullOrEmpty(TextoOriginal) Then Me.Text = TextoOriginal
        ' EfeitoBordaOriginal stays Nothing until the first activation, so deactivating before
        ' that leaves the border alone; an empty saved title likewise skips the text restore.
        If EfeitoBordaOriginal.HasValue Then
            Me.FormBorderEffect = EfeitoBordaOriginal.Value
            Me.ActiveGlowColor = CorGlowAtivaOriginal
            Me.InactiveGlowColor = CorGlowInativaOriginal
        End If
    End Sub

    ''' <summary>
    ''' The constructor's KeyPreview lets this see the hotkey released in any child control. In
    ''' hotkey mode the key starts dictation into a validated field or stops a running one; any
    ''' other mode, or a missing service instance, falls through to the voice toggle.
    ''' </summary>
    Public Async Sub APopUpForm_KeyUp(sender As Object, e As KeyEventArgs) Handles MyClass.KeyUp
        If e.Control AndAlso e.Alt AndAlso e.KeyCode = Keys.Y Then
            If (AzureServices.Instance IsNot Nothing AndAlso AzureServices.Instance.TipoTranscricao = AzureServices.EnumTipoTranscricao.IniciarComAF9) Then
                If (AzureServices.Instance.isTranscricaoIniciada = False) Then

                    ' ValidaCampo picks the target control from this form; dictation starts only
                    ' if CampoValido accepts it and the service is configured, otherwise the key
                    ' release does nothing.
                    Dim ctrl As Control = AzureServices.Instance.ValidaCampo(Me)

                    If (AzureServices.Instance.CampoValido(ctrl) AndAlso AzureServices.Instance.Configurado) Then

                        ' Entering or leaving the dictated field stops a hotkey transcription, so
                        ' dictation ends as soon as focus moves. These handlers are attached only
                        ' once to that field.
                        RemoveHandler ctrl.Enter, AddressOf ActiveControl_GotFocus
                        RemoveHandler ctrl.Leave, AddressOf ActiveControl_LostFocus
                        AddHandler ctrl.Enter, AddressOf ActiveControl_GotFocus
                        AddHandler ctrl.Leave, AddressOf ActiveControl_LostFocus

                        Await AzureServices.Instance.IniciarTranscricao(ctrl)

                        ' The glow is applied only after the awaited start has completed.
                        Me.AtivaTranscricaoVisual()

                    End If
                Else
                    Await AzureServices.Instance.PararTranscricao()

                    Me.DesativaTranscricaoVisual()
                End If
            Else
                Call AtualizaServicoAzure()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Attached to the dictated field's Enter event; stops hotkey dictation and clears the visual
    ''' cue when focus comes back into that field.
    ''' </summary>
    Private Async Sub ActiveControl_GotFocus(sender As Object, e As EventArgs)

        If (AzureServices.Instance IsNot Nothing AndAlso AzureServices.Instance.isTranscricaoIniciada AndAlso AzureServices.Instance.TipoTranscricao = AzureServices.EnumTipoTranscricao.IniciarComAF9) Then
            Await AzureServices.Instance.PararTranscricao()
            Me.DesativaTranscricaoVisual()
        End If
    End Sub

    ''' <summary>
    ''' Attached to the dictated field's Leave event; the same stop as on Enter, so moving focus
    ''' away ends dictation.
    ''' </summary>
    Private Async Sub ActiveControl_LostFocus(sender As Object, e As EventArgs)
        If (AzureServices.Instance IsNot Nothing AndAlso AzureServices.Instance.isTranscricaoIniciada AndAlso AzureServices.Instance.TipoTranscricao = AzureServices.EnumTipoTranscricao.IniciarComAF9) Then
            Await AzureServices.Instance.PararTranscricao()
            Me.DesativaTranscricaoVisual()
        End If
    End Sub

End Class
