' A DevExpress lookup editor that adds designer properties for a default value and a mandatory
' flag, colours its border from a validation status, and can be bound in one call to an
' ID/description data source. When a module name or numeric module ID is set at run time, a link
' glyph button replaces the editor's buttons. Pressing that button or double-clicking raises a
' cancellable event and then calls AbreModuloLink on the hosting form through late binding. The
' module that opens is told to start a new record or run a quick search, depending on the current
' value. Pressing Delete clears the selection.
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.QuavaTia.Controls

Namespace ComponentesVisuais
Public Class MyLookUpEdit
    Inherits DevExpress.XtraEditors.LookUpEdit
    ''' <summary>
    ''' Variável que contém os erros de preenchimento para controlar
    ''' a cor de preenchimento
    ''' </summary>
    ''' <remarks></remarks>
    Private m_BError As BError = Nothing
    ''' <summary>Está associado ao valor por defeito de Campo obrigatório</summary>
    Dim CampoObrig As Boolean = False
    Private Const PROP_CATEGORY As String = "Lanletia"
    ''' <summary>
    ''' Holds the default value as Object, though it is only ever assigned from the String setter of
    ''' ValorDefeito.
    ''' </summary>
    Dim m_ValorDefeito As Object = Nothing
    ''' <summary>
    ''' These values are passed to ClickFuncao of the opened module; because PesquisaRapida is set
    ''' to 100, NovoAutomatico follows as 101 and Mover as 102, while Novo is 0.
    ''' </summary>
    Public Enum enumOper
        Novo
        Gravar
        Cancelar
        Alterar
        Apagar
        Anular
        Pesquisar
        Imprimir
        VerAntes
        VerGrelha
        VerVersoes
        PesquisaRapida = 100
        NovoAutomatico
        Mover
    End Enum
    ''' <summary>
    ''' Raised on every assignment to BError, so listeners can recompute this field's valid state
    ''' straight away.
    ''' </summary>
    Public Event RefreshIsValidStateEvent(C As Object)
    ''' <summary>
    ''' Variável que contém os erros de preenchimento para controlar
    ''' a cor de preenchimento
    ''' </summary>
    ''' <remarks></remarks>
    Public Property BError As Object
        Set(value As Object)
            'Atribui a variável de preenchimento de erros para controlar
            'a cor de preenchimento
            m_BError = CType(value, BError)
            RaiseEvent RefreshIsValidStateEvent(Me)
        End Set
        Get
            Return m_BError
        End Get
    End Property


    <System.ComponentModel.Description("Valor por defeito"), System.ComponentModel.Category("Lanletia")>
    Overloads Property ValorDefeito() As String
        Get
            Return CStr(m_ValorDefeito)
        End Get
        Set(ByVal value As String)
            m_ValorDefeito = value
        End Set
    End Property
    <System.ComponentModel.Description("Colocar a True para indicar que o campo deverá ser preenchido"), System.ComponentModel.Category("Lanletia")>
    Overloads Property CampoObrigatorio() As Boolean
        Get
            Return CampoObrig
        End Get
        Set(ByVal value As Boolean)
            CampoObrig = value
        End Set
    End Property
    ''' <summary>
    ''' Coloca o campo indicando que o valor não é válido
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub SetFieldWarning(Status As BError.enumFieldWarning, Optional Icon As Drawing.Image = Nothing)
        ' Mandatory and HasError use the same LightCoral border.
        Dim BorderObrigatorio As Color = Color.LightCoral
        Dim BorderFundoMatriz As Color = Color.LightCoral
        Dim BorderFundoSearch As Color
        ' Nothing for a Color structure gives Color.Empty, so the OK statuses leave no explicit
        ' border colour.
        BorderFundoSearch = Nothing

        ' Simple style is set first so the custom border colour is visible; only the two OK
        ' statuses switch back to Default, and any other status keeps Simple with the previous
        ' colour.
        Me.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Select Case Status
            Case Lanletia.GalveTor.Shared.Libraries.BError.enumFieldWarning.Mandatory
                Me.Properties.Appearance.BorderColor = BorderFundoMatriz
            Case Lanletia.GalveTor.Shared.Libraries.BError.enumFieldWarning.MandatoryOK
                Me.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
                Me.Properties.Appearance.BorderColor = BorderFundoSearch
            Case Lanletia.GalveTor.Shared.Libraries.BError.enumFieldWarning.HasError
                Me.Properties.Appearance.BorderColor = BorderObrigatorio
            Case Lanletia.GalveTor.Shared.Libraries.BError.enumFieldWarning.NoErrors
                Me.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
                Me.Properties.Appearance.BorderColor = BorderFundoSearch
        End Select
    End Sub
  
    <System.ComponentModel.Description("Inicia o componente com tabela simples Código-Descrição. Por defeito com colunas ID e Descr"), System.ComponentModel.Category("Lanletia")>
    Public Overloads Sub Inicia(datasource As Object, _
                                Optional ByVal ColID As String = "ID", Optional ByVal ColDescr As String = "Descr", _
                                Optional ByVal ColIDCaption As String = "ID", Optional ByVal ColDescrCaption As String = "Descr.", _
                                Optional ByVal ModLink_ModuleName As String = "", Optional ByVal ModLink_ModuleModuloID As Integer = 0 _
                                , Optional ByVal ModLink_ModuleInput As String = "", Optional ByVal ModLink_ModuleLinkAction As Integer = 0)

        ' Clears the previous binding before the new source is applied.
        Me.Properties.DataSource = Nothing
        Me.Properties.DataSource = datasource
        Me.Properties.ValueMember = ColID
        Me.Properties.DisplayMember = ColDescr
        ' PopulateColumns builds columns from the source's fields, so ColID and ColDescr must name
        ' fields that exist, or the Columns lookups below find nothing.
        Me.Properties.PopulateColumns()
        ' A width of 9 keeps the code column narrow, leaving most of the drop-down for the
        ' description.
        Me.Properties.Columns(ColID).Width = 9
        Me.Properties.Columns(ColID).Caption = ColIDCaption
        Me.Properties.Columns(ColDescr).Caption = ColDescrCaption

        ' With an empty NullText and null input allowed, a cleared value shows a blank box instead
        ' of placeholder text.
        Me.Properties.NullText = String.Empty
        Me.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True

        ' An empty string or zero means "keep the current setting", so calling Inicia without link
        ' arguments does not remove a link that is already set.
        If Not (String.IsNullOrEmpty(ModLink_ModuleName)) Then Me.ModuleName = ModLink_ModuleName
        If Not (String.IsNullOrEmpty(ModLink_ModuleInput)) Then Me.ModuleInput = ModLink_ModuleInput

        If Not (ModLink_ModuleModuloID = 0) Then Me.ModuleModuloID = ModLink_ModuleModuloID
        If Not (ModLink_ModuleLinkAction = 0) Then Me.ModuleLinkAction = ModLink_ModuleLinkAction

    End Sub

    ''' <summary>
    ''' Delete sets EditValue to Nothing, which clears the selection instead of deleting characters.
    ''' </summary>
    Private Sub EditorKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Delete Then
            CType(sender, DevExpress.XtraEditors.LookUpEdit).EditValue = Nothing
        End If
    End Sub

#Region "ModLink"
    ''' <summary>
    ''' Handlers can set Continua to False to stop the module from opening.
    ''' </summary>
    Public Event EditorButtonOpenModuleClickEvent(ByRef Continua As Boolean)
    Public Event ModLinkNewRegCreatedEvent()

    Dim _ModuleName As String
    Dim _ModuleModuloID As String
    Dim _ModuleInput As String = String.Empty
    Dim _ModuleLinkAction As Integer = 0

    ''' <summary>
    ''' A single button instance is kept, so the Contains check and the reference comparison in
    ''' ButtonClick both find it.
    ''' </summary>
    Private ButtonLink As New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, My.Resources.Errors.AbrirModulo)

    Public Sub ModLinkNewRegCreated()
        RaiseEvent ModLinkNewRegCreatedEvent()
    End Sub
    <System.ComponentModel.Description("Permite abrir um módulo relacionado com o campo através do nome do módulo"), System.ComponentModel.Category("Lanletia")>
    Public Property ModuleName() As String
        Get
            Return _ModuleName
        End Get
        Set(ByVal value As String)
            _ModuleName = value
            If Not (String.IsNullOrEmpty(_ModuleName)) Then
                ' The design-mode check keeps the link button from being added inside the
                ' designer.
                If Not (Me.IsDesignMode) Then AdicionaOpcoesModLinkContextMenu()
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Permite abrir um módulo relacionado com o campo através do código do módulo"), System.ComponentModel.Category("Lanletia")>
    Public Property ModuleModuloID() As Integer
        Get
            Return CInt(_ModuleModuloID)
        End Get
        Set(ByVal value As Integer)
            ' The ID is stored as text and converted back on read; a value of 0 does not add the
            ' link button.
            _ModuleModuloID = CStr(value)
            If Not (CDbl(_ModuleModuloID) = 0) Then
                If Not (Me.IsDesignMode) Then AdicionaOpcoesModLinkContextMenu()
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Parametro de entrada do módulo definido em ModuleName"), System.ComponentModel.Category("Lanletia")>
    Public Property ModuleInput() As String
        Get
            Return _ModuleInput
        End Get
        Set(ByVal value As String)
            _ModuleInput = value
        End Set
    End Property
    <System.ComponentModel.Description("Acção Módulo Link"), System.ComponentModel.Category("Lanletia")>
    Public Property ModuleLinkAction() As Integer
        Get
            Return _ModuleLinkAction
        End Get
        Set(ByVal value As Integer)
            _ModuleLinkAction = value
        End Set
    End Property
    Private Sub AbreRegistoEvent() Handles Me.DoubleClick
        AbreRegisto()
    End Sub
    Private Sub AbreRegisto()
        Try
            ' Either a module name or a non-zero module ID is enough to try opening a module.
            If Not (String.IsNullOrEmpty(ModuleName)) OrElse Not (ModuleModuloID = 0) Then 'Verifica se é preciso abrir um módulo
                If Not Me.FindForm Is Nothing Then
                    ' Only forms whose direct base type name contains "FormGeral" are handled; on
                    ' any other form nothing happens.
                    If Me.FindForm.GetType.BaseType.Name.Contains("FormGeral") Then
                        Dim Continua As Boolean = True
                        RaiseEvent EditorButtonOpenModuleClickEvent(Continua)
                        If Continua Then
                            Dim obj As Object = Nothing
                            If Not (String.IsNullOrEmpty(ModuleName)) Then
                                ' The call is late-bound through CObj, so it resolves at run time
                                ' on the actual form; obj is expected to come back holding the
                                ' opened module. The name takes priority over the ID when both are
                                ' set.
                                CObj(Me.FindForm).AbreModuloLink(ModuleName, Me.EditValue, ModuleInput, False, obj)
                            ElseIf ModuleModuloID <> 0 Then
                                CObj(Me.FindForm).AbreModuloLink(ModuleModuloID, Me.EditValue, ModuleInput, False, obj)
                            End If
                            If obj IsNot Nothing Then
                                ' An empty value, or a numeric value equal to zero (for example
                                ' "0"), opens the module on a new record; any other value, for
                                ' example 42, runs a quick search (value 100) for it.
                                If String.IsNullOrEmpty(Me.EditValue) OrElse (IsNumeric(Me.EditValue) AndAlso CDec(Me.EditValue) = 0) Then
                                    obj.ClickFuncao(enumOper.Novo)
                                Else
                                    obj.ClickFuncao(enumOper.PesquisaRapida)
                                End If
                                ' Gives the opened module a reference back to this form and this
                                ' control.
                                obj.FormModuloAnterior = Me.FindForm
                                obj.ControloFormModuloAnterior = Me
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure along the way, including late-bound calls to members that do not exist,
            ' ends up in this message.
            MessageBox.Show("Configurações incorretas de Módulo Link: " & ex.Message)
        End Try
    End Sub

    Private Sub AdicionaOpcoesModLinkContextMenu()

        If itemAbrirRegisto Is Nothing Then

            ' A context menu is created if the control has none.
            If Me.ContextMenuStrip Is Nothing Then Me.ContextMenuStrip = New ContextMenuStrip

            'Se não impedir de adicionar (efeito estado/cidade/código postal duplicado)
            If Not (ModuleModuloID = 0) OrElse Not (String.IsNullOrEmpty(ModuleName)) Then
                ' Both the ModuleName and ModuleModuloID setters call this method, so the Contains
                ' check stops a second link button from being added when both are set.
                If Not (Me.Properties.Buttons.Contains(ButtonLink)) Then
                    ButtonLink.Image = IconManager.GetIcon(IconManager.enumIcons.Link)
                    ' Clearing removes every other button, including the drop-down button, so the
                    ' link button becomes the only one.
                    Me.Properties.Buttons.Clear()
                    Me.Properties.Buttons.Insert(0, ButtonLink)
                    ' The Help cursor signals that the field can open a related module.
                    Me.Cursor = Cursors.Help
                End If
            End If
        End If
    End Sub

    Private Sub ButtonClickAbreRegistoEvent(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles Me.ButtonClick
        ' The comparison is by reference, so only the link button opens the module; other buttons
        ' are ignored.
        If e.Button Is ButtonLink Then
            AbreRegisto()
        End If
    End Sub

    Private itemAbrirRegisto As ToolStripMenuItem

#End Region


End Class
End Namespace
