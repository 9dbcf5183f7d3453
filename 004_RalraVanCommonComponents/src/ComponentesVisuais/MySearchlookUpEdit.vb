' Extends the DevExpress search lookup editor with form-framework properties (error object,
' default value, required flag, read-only modes), a one-call setup for ID/description lists,
' per-user storage of the popup grid layout, and a button that opens a related module for the
' selected value. Inicia binds the data and columns and can store layout and module-link settings.
' AtivaConfiguracaoLayouts attaches Closed and Popup handlers that capture and reapply the grid
' layout through the shared layoutStream field, then loads any stored copy. A right mouse release
' shows the MenuHelper menu, and its ItemClickEvent is handled only after OnLoaded has subscribed
' to it, where it saves or clears the stored layout or raises ReloadDataEvent. ClosePopup also
' captures the layout when a filter is active.
Imports System.IO
Imports Lanletia.QuavaTia
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.GalveTor.Shared.Libraries.Entidades
Imports Lanletia.GalveTor.Shared.Libraries.Exceptions
Imports RalraVan.CommonComponents.Extensions
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace ComponentesVisuais

    Public Class MySearchlookUpEdit
        Inherits DevExpress.XtraEditors.SearchLookUpEdit
        Implements IAControl

#Region "Definições"
        ''' <summary>
        ''' Exposed through BError as Object but stored typed. The setter's CType makes any
        ''' non-BError value other than Nothing throw InvalidCastException.
        ''' </summary>
        Private m_BError As BError = Nothing
        Dim CampoObrig As Boolean = False
        Private Const PROP_CATEGORY = "Lanletia"
        ''' <summary>
        ''' Kept as Object but only ever assigned through the String property, so the getter always
        ''' hands back a String or Nothing.
        ''' </summary>
        Private m_ValorDefeito As Object = Nothing
        ''' <summary>
        ''' Owns the right-click menu. Its HasLayoutManagerOption flag is set by Inicia and
        ''' AtivaConfiguracaoLayouts, and its HasRefreshOption flag by HasReloadOption. Its
        ''' ItemClickEvent is handled in OnLoaded.
        ''' </summary>
        Private _Helper As New MenuHelper
        ''' <summary>
        ''' Raised only from the BError setter, so listeners can redraw the valid/invalid state each
        ''' time an error is assigned or cleared.
        ''' </summary>
        Public Event RefreshIsValidStateEvent(ByVal C As Object)
#End Region

#Region "Interface Generica"
        Public Property BError() As Object
            Get
                Return Me.m_BError
            End Get
            Set
                Me.m_BError = CType(Value, BError)

                ' Raised on every assignment, including assigning Nothing, so clearing an error
                ' also refreshes listeners.
                RaiseEvent RefreshIsValidStateEvent(Me)
            End Set
        End Property
        <System.ComponentModel.Description("Valor por defeito"), System.ComponentModel.Category(PROP_CATEGORY)>
        Public Property ValorDefeito As String
            Get
                Return m_ValorDefeito
            End Get
            Set(value As String)
                m_ValorDefeito = value
            End Set
        End Property

        <System.ComponentModel.Description("Colocar a True para indicar que o campo deverá ser preenchido"), System.ComponentModel.Category(PROP_CATEGORY)>
        Public Property CampoObrigatorio As Boolean
            Get
                Return CampoObrig
            End Get
            Set(value As Boolean)
                CampoObrig = value
            End Set
        End Property

        <System.ComponentModel.Description("O Nome da Entidade da base de dados a que se refere este campo"),
         System.ComponentModel.Category(PROP_CATEGORY)>
        Public Property Entidade As String

        <System.ComponentModel.Description("O Nome do Atributo da entidade a que se refere este campo"),
         System.ComponentModel.Category(PROP_CATEGORY)>
        Public Property Atributo As String

        Private _EmPesquisa As Boolean = False
        <System.ComponentModel.Description("Indica se este campo está em pesquisa ou não."),
         System.ComponentModel.Category(PROP_CATEGORY)>
        Public Property EmPesquisa As Boolean
            Get
                Return Me._EmPesquisa
            End Get
            Set(ByVal value As Boolean)
                ' Only true changes ReadOnly, forcing the field editable for searching. Setting
                ' false leaves ReadOnly as whatever it already was.
                If value Then
                    Me.Properties.ReadOnly = False
                End If
                Me._EmPesquisa = value
            End Set
        End Property

        Private _Pesquisa As Boolean = False
        <System.ComponentModel.Description("Indica se este campo é de pesquisa ou não."),
         System.ComponentModel.Category(PROP_CATEGORY)>
        Public Property Pesquisa As Boolean
            Get
                Return Me._Pesquisa
            End Get
            Set(ByVal value As Boolean)
                Me._Pesquisa = value
            End Set
        End Property

        Private _EmConsulta As Boolean = False
        <System.ComponentModel.Description("Indica se este campo é apenas de Consulta ou não."),
         System.ComponentModel.Category(PROP_CATEGORY)>
        Public Property EmConsulta As Boolean
            Get
                Return Me._EmConsulta
            End Get
            Set(ByVal value As Boolean)
                ' Unlike EmPesquisa, both values are applied: true makes the field read-only and
                ' false makes it editable again.
                Me.Properties.ReadOnly = value
                Me._EmConsulta = value
            End Set
        End Property

        <System.ComponentModel.Description("Bloqueia Campo"),
         System.ComponentModel.Category(PROP_CATEGORY)>
        Public WriteOnly Property Bloqueado As Boolean
            Set(ByVal value As Boolean)

                ' Writes the same ReadOnly flag as EmConsulta, EmPesquisa and State, so whichever
                ' of them is set last decides editability. The current value can be read back
                ' through State.
                Me.Properties.ReadOnly = value
            End Set
        End Property

        Private _TpCampo As TpCampos = TpCampos.Texto
        <System.ComponentModel.Description("Indica qual é o tipo do campo."),
         System.ComponentModel.Category(PROP_CATEGORY)>
        Public Property TipoCampo As TpCampos
            Get
                Return Me._TpCampo
            End Get
            Set(ByVal value As TpCampos)
                Me._TpCampo = value
            End Set
        End Property

#End Region
        <System.ComponentModel.Description("Inicia o componente com tabela simples Código-Descrição. Por defeito com colunas ID e Descr"),
         System.ComponentModel.Category(PROP_CATEGORY)>
        Public Sub Inicia(ByVal datasource As Object,
                          Optional ByVal ColID As String = "ID", Optional ByVal ColDescr As String = "Descr",
                          Optional ByVal ColIDCaption As String = "ID", Optional ByVal ColDescrCaption As String = "Descr.",
                          Optional ByVal LayoutManager_StConnection As String = "", Optional ByVal LayoutManager_EntradaID As String = "", Optional ByVal LayoutManager_UtilizadorID As Integer = 0,
                          Optional ByVal ModLink_ModuleName As String = "", Optional ByVal ModLink_ModuleModuloID As Integer = 0, Optional ByVal ModLink_ModuleInput As String = "", Optional ByVal ModLink_ModuleLinkAction As Integer = 0)
            Me.Properties.DataSource = Nothing
            Me.Properties.DataSource = datasource
            ' The ValueMember column supplies EditValue, and the DisplayMember column is what the
            ' text box shows.
            Me.Properties.ValueMember = ColID
            Me.Properties.DisplayMember = ColDescr
            ' Only these two columns appear, because AutoPopulateColumns is turned off below. The
            ' ID column is 50 pixels wide and the description column 300.
            Me.AddColumn(New Extensions.Column() With
                         {.FieldName = ColID,
                          .Caption = ColIDCaption,
                          .Width = 50})
            Me.AddColumn(New Extensions.Column() With
                         {.FieldName = ColDescr,
                          .Caption = ColDescrCaption,
                          .Width = 300})
            Me.Properties.PopupFilterMode = DevExpress.XtraEditors.PopupFilterMode.Default
            ' Popup width is taken from the control's width at the moment Inicia runs. Later
            ' resizes of the control do not change it.
            Me.Properties.PopupFormSize = New System.Drawing.Size(Me.Width, 275)
            Me.Properties.View.OptionsFind.ShowFindButton = False
            Me.Properties.View.OptionsFind.ShowClearButton = False
            Me.Properties.View.OptionsFind.ShowFindButton = False
            Me.Properties.View.OptionsFind.ShowClearButton = False
            ' An empty NullText together with AllowNullInput lets the field show blank when no
            ' value is chosen. EditorKeyDown relies on AllowNullInput to let Delete clear the
            ' value.
            Me.Properties.NullText = String.Empty
            Me.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
            ' Without this, the grid would add a column for every field of the data source instead
            ' of just the two configured ones.
            Me.Properties.View.OptionsBehavior.AutoPopulateColumns = False
            Me.Properties.View.SetBaseConfiguration()
            Me.Properties.View.OptionsSelection.MultiSelect = False
            Me.Properties.BestFitMode = BestFitMode.BestFitResizePopup
            StConnection = LayoutManager_StConnection
            EntradaId = LayoutManager_EntradaID
            UtilizadorId = LayoutManager_UtilizadorID
            ' The layout menu options are enabled only when both the connection and entry id are
            ' non-empty. Inicia only stores these values; the Popup and Closed handlers that
            ' reapply layouts are attached only by AtivaConfiguracaoLayouts.
            If Not String.IsNullOrEmpty(StConnection) AndAlso Not String.IsNullOrEmpty(EntradaId) AndAlso Not Me._Helper.HasLayoutManagerOption Then
                Me._Helper.HasLayoutManagerOption = True
            End If

            ' Assigning ModuleName or ModuleModuloID triggers AdicionaOpcoesModLinkContextMenu at
            ' run time, which adds the open-module button.
            If Not String.IsNullOrEmpty(ModLink_ModuleName) Then Me.ModuleName = ModLink_ModuleName
            If Not String.IsNullOrEmpty(ModLink_ModuleInput) Then Me.ModuleInput = ModLink_ModuleInput
            ' For Integer parameters, comparing with Nothing means comparing with 0, so 0 means
            ' "not given". For example, ModLink_ModuleModuloID = 0 leaves ModuleModuloID
            ' untouched, while 7 sets it and adds the link button.
            If Not ModLink_ModuleModuloID = Nothing Then Me.ModuleModuloID = ModLink_ModuleModuloID
            If Not ModLink_ModuleLinkAction = Nothing Then Me.ModuleLinkAction = ModLink_ModuleLinkAction

            AddHandler Me.BeforePopup, AddressOf SearchLookUpEdit_BeforePopup

            ' A fresh controller replaces any earlier one. Its handler fills the tooltip with the
            ' control's display text at hover time.
            Me.ToolTipController = New ToolTipController()
            AddHandler Me.ToolTipController.GetActiveObjectInfo,
                       Sub(ss, ee)
                           'a verificação "ee.Info Is Nothing" evita que o tooltipt seja populado sempre que abrimos um Popup
                           'em que é disparado outro evento GetActiveObjectInfo que acaba por substituir a informação deste Tooltip antes do Popup de facto abrir
                           If (ee.Info Is Nothing) Then
                               Dim s = TryCast(ee.SelectedControl, MySearchlookUpEdit)
                               ee.Info = New ToolTipControlInfo(s, s.Text)
                           End If
                       End Sub
        End Sub

        ''' <summary>
        ''' Delete clears the selection only when the field is editable and null input is allowed.
        ''' Otherwise the key falls through to the base behaviour.
        ''' </summary>
        Private Sub EditorKeyDown(sender As Object, e As Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            If Me.ReadOnly = False AndAlso Me.Properties.AllowNullInput = DefaultBoolean.True Then
                If e.KeyCode = Keys.Delete Then
                    CType(sender, DevExpress.XtraEditors.SearchLookUpEdit).EditValue = Nothing
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the layout entry key from the module id and optional entry parameter. For
        ''' example, idModulo "12" and parEntrada "A" give "12_A", while an empty parEntrada gives
        ''' just "12".
        ''' </summary>
        Public Sub AtivaConfiguracaoLayouts(ByVal conexao As String, ByVal idModulo As String, ByVal parEntrada As String, ByVal idUtilizador As Integer)

            If String.IsNullOrEmpty(parEntrada) Then
                AtivaConfiguracaoLayouts(conexao, String.Format("{0}", idModulo), idUtilizador)
            Else
                AtivaConfiguracaoLayouts(conexao, $"{idModulo}_{parEntrada}", idUtilizador)
            End If

        End Sub

        ''' <summary>
        ''' Stores the key parts and wires layout capture on close and reapply on popup. It then
        ''' enables the menu options and loads the stored layout, so a saved layout applies from the
        ''' first popup.
        ''' </summary>
        Private Sub AtivaConfiguracaoLayouts(ByVal conexao As String, ByVal idEntradaMenu As String, ByVal idUtilizador As Integer)

            StConnection = conexao
            EntradaId = idEntradaMenu
            UtilizadorId = idUtilizador

            AddHandler Me.Closed, Sub(ss, ee)
                                      ' Each close records the find-panel text and the full
                                      ' current grid layout, replacing layoutStream with a new
                                      ' stream.
                                      findFilterText = TryCast(ss, DevExpress.XtraEditors.SearchLookUpEdit).Properties.View.FindFilterText()
                                      layoutStream = New MemoryStream
                                      TryCast(ss, DevExpress.XtraEditors.SearchLookUpEdit).Properties.View.SaveLayoutToStream(layoutStream)

                                  End Sub
            AddHandler Me.Popup, Sub(ss, ee)
                                     ' layoutStream starts as an empty MemoryStream, so nothing is
                                     ' restored until a layout has been loaded from the database
                                     ' or captured on a close.
                                     If layoutStream.Length > 0 Then
                                         ' Captions are remembered before the restore and put back
                                         ' afterwards, so a stored layout can change widths, order
                                         ' and filters while the captions set in code win. For
                                         ' example, a column captioned "Código" in code keeps that
                                         ' caption even if the stored layout says "ID".
                                         Dim dic As New Dictionary(Of String, String)
                                         ' BeginUpdate and EndUpdate bracket the restore and
                                         ' caption changes, so the grid applies them as one
                                         ' update.
                                         TryCast(ss, DevExpress.XtraEditors.SearchLookUpEdit).Properties.View.BeginUpdate()
                                         If TryCast(ss, DevExpress.XtraEditors.SearchLookUpEdit).Properties.View.Columns IsNot Nothing AndAlso TryCast(ss, DevExpress.XtraEditors.SearchLookUpEdit).Properties.View.Columns.Any() Then
                                             dic = TryCast(ss, DevExpress.XtraEditors.SearchLookUpEdit).Properties.View.Columns.ToDictionary(Of String, String)(Function(c) c.FieldName.ToString(), Function(c) c.Caption)
                                         End If
                                         ' Reading from a new stream over ToArray starts at
                                         ' position 0. layoutStream itself is left at its end
                                         ' after SaveLayoutToStream, so reading it directly would
                                         ' yield nothing.
                                         TryCast(ss, DevExpress.XtraEditors.SearchLookUpEdit).Properties.View.RestoreLayoutFromStream(New MemoryStream(layoutStream.ToArray()))
                                         If dic.Any() Then
                                             TryCast(ss, DevExpress.XtraEditors.SearchLookUpEdit).Properties.View.Columns.AsEnumerable.ToList.ForEach(Sub(c)
                                                                                                                                                                        If (dic.ContainsKey(c.FieldName.ToString())) Then
                                                                                                                                                                            c.Caption = dic.Item(c.FieldName.ToString())
                                                                                                                                                                        End If
                                                                                                                                                                    End Sub)
                                         End If

                                         ' Puts back the search text typed before the last close,
                                         ' by finding the popup's find box by its control name
                                         ' "teFind".
                                         TryCast(TryCast(ss, DevExpress.Utils.Win.IPopupControl).PopupWindow.Controls.Find("teFind", True).First, TextEdit).Text = findFilterText
                                         TryCast(ss, DevExpress.XtraEditors.SearchLookUpEdit).Properties.View.EndUpdate()
                                     End If
                                 End Sub
            ' The menu option is enabled before loading, so Save and Clear are available even when
            ' no stored layout exists yet.
            Me._Helper.HasLayoutManagerOption = True
            LoadLayout()

        End Sub
        ''' <summary>
        ''' Together with UtilizadorId and the control's Name, this and EntradaId form the key used
        ''' to store and fetch layouts. An empty connection makes LoadLayout, SaveLayout and the
        ''' clear action do nothing.
        ''' </summary>
        Public Property StConnection() As String
            Get
                Return _StConnection
            End Get
            Set(ByVal Value As String)
                _StConnection = Value
            End Set
        End Property
        Public Property EntradaId() As String
            Get
                Return _EntradaId
            End Get
            Set(ByVal Value As String)
                _EntradaId = Value
            End Set
        End Property
        Public Property UtilizadorId() As Integer
            Get
                Return _UtilizadorId
            End Get
            Set(ByVal Value As Integer)
                _UtilizadorId = Value
            End Set
        End Property
        Private _StConnection As String = ""
        Private _EntradaId As String
        Private _UtilizadorId As Integer = 0
#Region "Layout Manager"
        ''' <summary>
        ''' Shared by the Closed and Popup handlers, ClosePopup, LoadLayout and SaveLayout. Each
        ''' writer replaces it with a new stream rather than rewriting the old one.
        ''' </summary>
        Dim layoutStream As New MemoryStream
        ''' <summary>
        ''' Set only by the Closed handler, so it stays Nothing until the popup has been closed once
        ''' after AtivaConfiguracaoLayouts.
        ''' </summary>
        Private findFilterText As String
        ''' <summary>
        ''' Failures here are rethrown wrapped in BErrorException to the caller, unlike SaveLayout
        ''' and the clear action, which report errors through MessageController.
        ''' </summary>
        Private Sub LoadLayout()
            Try
                Dim myView As GridView = Me.Properties.View
                If String.IsNullOrEmpty(StConnection) Then Exit Sub
                ' Saved layouts are keyed by connection, entry id, user id and the control's Name,
                ' so renaming the control leaves its saved layouts unused. A Nothing result leaves
                ' layoutStream as it was.
                Dim result As Byte() = DropDownLayoutManager.GetXMLGrid(StConnection, EntradaId, UtilizadorId, Me.Name)
                If result IsNot Nothing Then
                    layoutStream = New MemoryStream(result)
                End If
            Catch ex As Exception
                Throw New BErrorException(ex)
            End Try
        End Sub

        Private Sub GravarToolStripMenuItem_Click()
            SaveLayout()
        End Sub

        Private Sub SaveLayout()
            Try

                If String.IsNullOrEmpty(StConnection) Then Exit Sub
                ' This saves the grid as it is now, not the last captured stream, and refreshes
                ' layoutStream with it.
                layoutStream = New MemoryStream()
                Me.Properties.View.SaveLayoutToStream(layoutStream)
                ' The success message is shown only after Gravar_Layout returns without throwing.
                ' Any failure is shown as a BError instead.
                DropDownLayoutManager.Gravar_Layout(StConnection, EntradaId, UtilizadorId, Me.Name, layoutStream.ToArray(), "")
                MessageController.Instance.ShowMessage(My.Resources.Errors.LocalMsgSaveLayout, MessageController.enumIcon.Success)
            Catch ex As Exception
                MessageController.Instance.ShowMessage(New BError(ex))
            End Try
        End Sub

        Private Sub LimparLayoutToolStripMenuItem_Click()
            Try
                ' Limpar_Layout takes the user id before the entry id, the reverse of the argument
                ' order used with GetXMLGrid and Gravar_Layout.
                If String.IsNullOrEmpty(StConnection) Then Exit Sub
                ' Only the stored copy is removed. layoutStream is left as it is, so the current layout
                ' still applies to later popups in this session.
                DropDownLayoutManager.Limpar_Layout(StConnection, UtilizadorId, EntradaId, Me.Name)
                MessageController.Instance.ShowMessage(My.Resources.Errors.LocalMsgClearLayout, MessageController.enumIcon.Success)
            Catch ex As Exception
                MessageController.Instance.ShowMessage(New BError(ex))
            End Try
        End Sub

        ''' <summary>
        ''' The menu handler is attached here rather than in Inicia, so menu clicks do nothing until
        ''' the control has loaded. Refresh only raises ReloadDataEvent, and the owner must reload
        ''' the data source itself.
        ''' </summary>
        Protected Overrides Sub OnLoaded()
            MyBase.OnLoaded()
            AddHandler Me._Helper.ItemClickEvent,
                Sub(operation As MenuHelper.enumOperation)
                    Select Case operation
                        Case MenuHelper.enumOperation.SaveLayout
                            GravarToolStripMenuItem_Click()
                        Case MenuHelper.enumOperation.ClearLayout
                            LimparLayoutToolStripMenuItem_Click()
                        Case MenuHelper.enumOperation.Refresh
                            RaiseEvent ReloadDataEvent(Me, New EventArgs)
                    End Select
                End Sub
        End Sub
#End Region

#Region "Configurar opções de MenuHelper."
        ''' <summary>
        ''' The base handling runs first, then a right-button release opens the MenuHelper menu for
        ''' this control.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(e As Windows.Forms.MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Me._Helper.ShowMenu(Me)
            End If
        End Sub

        Private _HasReloadDataOption As Boolean = False
        <System.ComponentModel.Description("Indica se a SearchLookUpEdit tem função de reload."),
        System.ComponentModel.Category(PROP_CATEGORY)>
        Public Property HasReloadOption As Boolean
            Get
                Return Me._HasReloadDataOption
            End Get
            Set(ByVal Value As Boolean)
                Me._HasReloadDataOption = Value
                ' Setting true turns the refresh menu option on. Setting false does not turn it
                ' back off.
                If Value Then
                    Me._Helper.HasRefreshOption = True
                End If
            End Set
        End Property
        Public Event ReloadDataEvent As EventHandler
#End Region

#Region "Module Link"

        Friend WithEvents fPropertiesView As GridView

        ''' <summary>
        ''' Continua is passed ByRef starting as True. A handler that sets it to False stops
        ''' AbreRegisto from opening the module.
        ''' </summary>
        Public Event EditorButtonOpenModuleClickEvent(ByRef Continua As Boolean)
        Public Event ModLinkNewRegCreatedEvent()
        ''' <summary>
        ''' Lets outside code raise ModLinkNewRegCreatedEvent on this control.
        ''' </summary>
        Public Sub ModLinkNewRegCreated()
            RaiseEvent ModLinkNewRegCreatedEvent()
        End Sub
        Private itemAbrirRegisto As ToolStripMenuItem

        Private _ModuleName As String
        <System.ComponentModel.Description("Permite abrir um módulo relacionado com o campo através do nome do módulo"),
        System.ComponentModel.Category("Lanletia")>
        Public Property ModuleName As String
            Get
                Return _ModuleName
            End Get
            Set
                _ModuleName = value
                ' The link button is added only at run time, not in the designer. Setting an empty
                ' name later does not remove a button already added.
                If Not String.IsNullOrEmpty(_ModuleName) AndAlso Not Me.IsDesignMode Then
                    AdicionaOpcoesModLinkContextMenu()
                End If
            End Set
        End Property
        Private _ModuleModuloID As String
        <System.ComponentModel.Description("Permite abrir um módulo relacionado com o campo através do código do módulo"),
        System.ComponentModel.Category("Lanletia")>
        Public Property ModuleModuloID As Integer
            Get
                Return _ModuleModuloID
            End Get
            Set
                _ModuleModuloID = value
                ' A nonzero id outside the designer adds the same link button as ModuleName. The
                ' Contains check in AdicionaOpcoesModLinkContextMenu stops a second one being
                ' added when both are set.
                If _ModuleModuloID <> 0 AndAlso Not Me.IsDesignMode Then
                    AdicionaOpcoesModLinkContextMenu()
                End If
            End Set
        End Property
        Private _ModuleInput As String = String.Empty
        <System.ComponentModel.Description("Parametro de entrada do módulo definido em ModuleName"),
        System.ComponentModel.Category("Lanletia")>
        Public Property ModuleInput As String
            Get
                Return _ModuleInput
            End Get
            Set
                _ModuleInput = value
            End Set
        End Property

        Private _ModuleLinkAction As Integer = 0
        <System.ComponentModel.Description("Acção Módulo Link"),
        System.ComponentModel.Category("Lanletia")>
        Public Property ModuleLinkAction As Integer
            Get
                Return _ModuleLinkAction
            End Get
            Set
                _ModuleLinkAction = value
            End Set
        End Property
        ''' <summary>
        ''' A single button instance per control. Its identity is used both by Buttons.Contains and
        ''' by the ButtonClick filter.
        ''' </summary>
        Private ButtonLink As New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, My.Resources.Errors.AbrirModulo)

        Private Sub AbreRegistoEvent()
            AbreRegisto()
        End Sub

        ''' <summary>
        ''' Opens the linked module only when a module name or nonzero id is set, the control is on
        ''' a form, and no EditorButtonOpenModuleClickEvent handler cancels. ModuleName takes
        ''' precedence over ModuleModuloID.
        ''' </summary>
        Private Sub AbreRegisto()
            Try
                If String.IsNullOrEmpty(Me.ModuleName) = False OrElse Me.ModuleModuloID <> Nothing Then
                    If Me.FindForm IsNot Nothing Then
                        Dim Go = True
                        RaiseEvent EditorButtonOpenModuleClickEvent(Go)
                        If Go Then

                            Dim ModInstance As Object = Nothing
                            Dim FormAnteriorReal As Windows.Forms.Form = Me.FindForm
                            ' The check compares the full name of the form's immediate base type
                            ' only. When it matches, the module is opened from the form that
                            ' opened the popup rather than from the popup itself.
                            If Me.FindForm.GetType.BaseType.ToString = "RalraVan.CommonComponents.APopUpForm" Then
                                FormAnteriorReal = CType(Me.FindForm, APopUpForm).FormAnterior
                            End If
                            If Not String.IsNullOrEmpty(Me.ModuleName) Then
                                ' AbreModuloLink and the ModInstance members are resolved by late
                                ' binding through CObj. A form without a matching method fails at
                                ' run time and lands in the Catch below.
                                CObj(FormAnteriorReal).AbreModuloLink(Me.ModuleName, Me.EditValue, Me.ModuleInput, False, ModInstance)
                            ElseIf Me.ModuleModuloID <> Nothing Then
                                CObj(FormAnteriorReal).AbreModuloLink(Me.ModuleModuloID, Me.EditValue, Me.ModuleInput, False, ModInstance)
                            End If
                            'Se devolver os dados, a acção do módulo link é abrir um novo
                            If ModInstance IsNot Nothing Then
                                ' CStr(Nothing) is an empty string, so an empty selection opens a
                                ' new record. For example, EditValue Nothing or 0 gives Novo,
                                ' while 57 gives PesquisaRapida on that value.
                                If String.IsNullOrEmpty(CStr(Me.EditValue)) OrElse
                                    (IsNumeric(Me.EditValue) AndAlso CDec(Me.EditValue) = 0) Then
                                    ModInstance.ClickFuncao(enumOper.Novo)
                                Else
                                    ModInstance.ClickFuncao(enumOper.PesquisaRapida)
                                End If
                                ' Links the opened module back to the real originating form and to
                                ' this control.
                                ModInstance.FormModuloAnterior = FormAnteriorReal
                                ModInstance.ControloFormModuloAnterior = Me
                            End If

                        End If

                    End If
                End If
            Catch ex As Exception
                ' Any failure in the chain, including late-binding errors, is shown as a message
                ' prefixed with the module-link configuration text instead of being thrown.
                MessageBox.Show("Configurações incorretas de Módulo Link: " + ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Creates an empty ContextMenuStrip if the control has none, then adds the link button
        ''' once. Its icon comes by module name first, then by module id, with a DevExpress
        ''' "hyperlink" icon as fallback.
        ''' </summary>
        Private Sub AdicionaOpcoesModLinkContextMenu()
            If Me.itemAbrirRegisto Is Nothing Then
                If Me.ContextMenuStrip Is Nothing Then
                    Me.ContextMenuStrip = New ContextMenuStrip

                End If

                If Me.ModuleModuloID <> Nothing OrElse Not String.IsNullOrEmpty(Me.ModuleName) Then
                    If Not Me.Properties.Buttons.Contains(Me.ButtonLink) Then

                        If Not String.IsNullOrEmpty(Me.ModuleName) Then
                            ButtonLink.Image = Imagens.IconController.Instance.GetIconByModuleName(Me.ModuleName)
                        ElseIf Me.ModuleModuloID <> Nothing Then
                            ButtonLink.Image = Imagens.IconController.Instance.GetIcon(Me.ModuleModuloID)
                        End If
                        If ButtonLink.Image Is Nothing Then ButtonLink.Image = Imagens.UtilidadesImagem.GetDevExpressIcone("hyperlink", DevExpress.Utils.Design.ImageType.Colored, DevExpress.Utils.Design.ImageSize.Small)
                        Me.Cursor = Cursors.Help
                        Me.ButtonLink.Tag = "OpenModule"
                        Me.ButtonLink.IsDefaultButton = False
                        Me.ButtonLink.IsLeft = False
                        ' The handler checks the button by reference, so clicks on the dropdown or
                        ' any other editor buttons are ignored here.
                        AddHandler ButtonClick, Sub(s, e)
                                                    If e.Button Is ButtonLink Then
                                                        AbreRegisto()
                                                    End If
                                                End Sub

                        If Me.Properties.Buttons.Count = 0 Then
                            Me.Properties.Buttons.Add(Me.ButtonLink)
                            Me.Properties.ActionButtonIndex = Me.Properties.Buttons.Count
                        Else
                            ' After adding the link, the last Combo-kind button becomes the action
                            ' button, so the dropdown rather than the link keeps the default
                            ' action. For example, buttons [Combo, Link] give ActionButtonIndex 0.
                            Me.Properties.Buttons.Add(Me.ButtonLink)
                            For i = 0 To Me.Properties.Buttons.Count - 1
                                If Me.Properties.Buttons.Item(i).Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Combo Then
                                    Me.Properties.ActionButtonIndex = i
                                End If
                            Next
                        End If
                    End If


                End If
            End If

        End Sub

#End Region

        ''' <summary>
        ''' Editable state expressed as the inverse of Properties.ReadOnly, so setting State false
        ''' is the same as Bloqueado true.
        ''' </summary>
        Public Property State As Boolean Implements IAControl.State
            Get
                Return Not Me.Properties.ReadOnly
            End Get
            Set
                Me.Properties.ReadOnly = Not Value
            End Set
        End Property

        ''' <summary>
        ''' Hides the base Value with an Overloads property that reads and writes EditValue, the
        ''' ValueMember column value.
        ''' </summary>
        Public Overloads Property Value As Object Implements IAControl.Value
            Get
                Return Me.EditValue
            End Get
            Set
                Me.EditValue = Value
            End Set
        End Property

        Protected Overrides Sub ClosePopup(closeMode As PopupCloseMode)
            ' The layout is captured here only when the view has an active filter. Otherwise
            ' layoutStream keeps the last loaded or captured layout.
            If Not String.IsNullOrEmpty(Me.Properties.View.ActiveFilterString) Then
                ' The layout is saved before MyBase.ClosePopup, so it reflects the view as the
                ' user left it. When AtivaConfiguracaoLayouts has run, its Closed handler also
                ' replaces layoutStream on close.
                layoutStream = New MemoryStream
                Me.Properties.View.SaveLayoutToStream(layoutStream)
            End If
            MyBase.ClosePopup(closeMode)
        End Sub
#Region "Enum"

        ''' <summary>
        ''' Operation codes passed to ClickFuncao on the opened module. Novo through VerVersoes take
        ''' 0 to 10 in order, and the last three are fixed at 100, 101 and 102.
        ''' </summary>
        Public Enum enumOper
            Novo = 0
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
            NovoAutomatico = 101
            Mover = 102
        End Enum
#End Region

    End Class

End Namespace
