' Hosts an editable grid for maintaining translation dictionary entries: each row pairs a Key with
' a Value for a language, entity, unit, user, module or listing. Inicialize must run first,
' because it sets the connection string, builds the lazy lookup lists and the grid columns that
' read them, and then loads the rows. While the user edits, the grid events record changed IDs in
' one queue and deleted IDs in another. The save event of txtOkCancelOperation then writes and
' deletes from those two queues and reloads. The row context menu adds translation, find and
' replace, language replacement and, in server mode, exclusion; each menu item carries its
' operation as text in its Tag.
Imports Lanletia.GalveTor.Shared.Libraries
Imports RalraVan.CommonComponents.Extensions
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports System.ComponentModel

Public Class Dictionary
    Inherits DevExpress.XtraEditors.XtraUserControl

    ''' <summary>
    ''' Full type names, with nested types written using "+" between the outer and inner type, in
    ''' the form Type.FullName gives them.
    ''' </summary>
    Public Shared ReadOnly WhiteListedControls As String() = {"AMS_Framework.myIGCombobox",
            "AMS_Framework.myIGGrid",
            "AMS_Framework.myIGButton",
            "AMS_UserControlsDA.myIGComboArea+myIGDataComboboxArea",
            "AMS_UserControlsDA.myIGComboCliente+myIGDataComboboxCliente",
            "AMS_UserControlsDA.myIGComboFuncionario+myIGDataComboboxFuncionario",
            "AMS_UserControlsDA.myIGComboLaboratorio+myIGDataComboboxLaboratorio",
            "AMS_UserControlsDA.myIGComboMetodos+myIGDataComboboxMetodos",
            "AMS_UserControlsDA.myIGComboParametros+myIGDataComboboxParametros",
            "AMS_UserControlsDA.myIGComboPonto+myIGDataComboboxPonto",
            "AMS_UserControlsDA.myIGComboTpAmostra+myIGDataComboboxTpAmostra",
            "AMS_UserControls.uclBarraSupdeFerramentas",
            "AMS_UserControls.uclBarraSupConsultas",
            "AMS_UserControls.uclBarraSupMapas",
            "AMS_UserControls.uclBarradeFerramentas",
            "AMS_UserControls.uclFormulaBuilder",
            "AMS_Framework.myIGLabel",
            "ControlosEspeciais.MyTab", 'Mudei de AMS_Framework para ControlosEspeciais
            "DCENTERLibraries.BRadioButton",
            "DCENTERLibraries.BGroup",
            "DONORLibraries.BRadioButton",
            "DONORLibraries.BGroup",
            "Lanletia.FrameWork.ComponentesVisuais.MyRadioButton",
            "Lanletia.FrameWork.ComponentesVisuais.MyDataGrid",
            "RalraVan.CommonComponents.ComponentesVisuais.MyTextEdit",
            "Lanletia.FrameWork.ComponentesVisuais.MyCheckBox",
            "RalraVan.CommonComponents.MyDXGrid",
            "RalraVan.CommonComponents.OkCancelOperation",
            "RalraVan.CommonComponents.Extensibility.Extensibility",
            "RalraVan.CommonComponents.ComponentesVisuais.MyCheckEdit",
            "RalraVan.CommonComponents.ComponentesVisuais.MyUltraGrid",
            "RalraVan.CommonComponents.myIGGrid",
            "Lanletia.FrameWork.CamposAdicionais",
            "Lanletia.FrameWork.ComponentesVisuais.MyAmbGroupBox",
            "Lanletia.FrameWork.ComponentesVisuais.MyGroupBox",
            "Lanletia.QuavaTia.Documents.Modules.ComponentesVisuais.DocsGrid",
            "Lanletia.QuavaTia.Documents.Modules.DocsGrid",
            "ControlosEspeciais.MyTab", 'adicionado para necesitar de personalizacao
            "DevExpress.XtraBars.Navigation.TabNavigationPage", 'Adicionado para necessidade de personaização
            "DevExpress.XtraBars.Navigation.NavigationPage", 'Adicionado para necessidade de personaização
            "DevExpress.XtraTab.XtraTabPage", 'Adicionado para necessidade de personaização
            "DevExpress.XtraTab.XtraTabControl", 'Adicionado para necessidade de personaização
            "DevExpress.XtraEditors.RadioGroup",
            "DevExpress.XtraEditors.GroupControl",
            "DevExpress.XtraEditors.ButtonEdit",
            "DevExpress.XtraEditors.LabelControl",
            "DevExpress.XtraEditors.CheckEdit",
            "DevExpress.XtraEditors.CheckButton",
            "DevExpress.XtraEditors.SimpleButton",
            "DevExpress.XtraEditors.ToggleSwitch",
            "DevExpress.XtraTreeList.TreeList",
            "DevExpress.XtraGantt.GanttControl",
            "DevExpress.XtraEditors.ProgressBarControl",
            "DevExpress.XtraEditors.RadioGroup",
            "DevExpress.XtraGrid.GridControl",
            "DevExpress.XtraBars.Navigation.TabPane",
            "DevExpress.XtraBars.Docking.DockPanel",
            "DevExpress.XtraLayout.LayoutControl",
            "DevExpress.XtraEditors.DropDownButton",
            "DevExpress.XtraEditors.TextEdit",
            "RalraVan.CommonComponents.ComponentesVisuais.MySearchlookUpEdit",
            "DevExpress.XtraEditors.MemoEdit",
            "DevExpress.XtraEditors.ButtonEdit",
            "DevExpress.XtraEditors.DateEdit",
            "DevExpress.XtraEditors.SearchLookUpEdit",
            "DevExpress.XtraLayout.SimpleLabelItem",
            "Infragistics.Win.UltraWinGrid.UltraCombo",
            "Infragistics.Win.UltraWinGrid.UltraGrid",
            "Infragistics.Win.UltraWinEditors.UltraOptionSet",
            "Infragistics.Win.UltraWinGrid.UltraDropDown",
            "Infragistics.Win.UltraWinTree.UltraTree", 'adicionado para traduzir treeview
            "Infragistics.Win.UltraWinTree.UltraTreeNode",
            "Infragistics.Win.Misc.UltraLabel",
            "Infragistics.Win.UltraWinEditors.UltraCheckEditor",
            "Infragistics.Win.Misc.UltraButton",
            "Infragistics.Win.UltraWinChart.IGWinTooltip",
            "Infragistics.Win.Misc.UltraExpandableGroupBox",
            "Infragistics.Win.Misc.UltraGroupBox",
            "Infragistics.Win.UltraWinTabControl.UltraTabControl",
            "Infragistics.Win.Misc.UltraDropDownButton",
            "Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar",
            "Infragistics.Win.Misc.UltraTilePanel",
            "System.Windows.Forms.ToolStrip", 'adicionado para os elementos da barra de ferramentas principal.
            "System.Windows.Forms.DataGrid",
            "System.Windows.Forms.ListView",
            "System.Windows.Forms.Label",
            "System.Windows.Forms.RadioButton",
            "System.Windows.Forms.GroupBox",
            "System.Windows.Forms.CheckBox",
            "System.Windows.Forms.Button",
            "System.Windows.Forms.ProgressBar",
            "System.Windows.Forms.TabPage",
            "DevExpress.XtraEditors.ColorPickEdit",
            "DevExpress.XtraEditors.SpinEdit"
                                                    }

#Region " Eventos de Botões do formulario decorativo - Menu Ficheiro"

    ''' <summary>
    ''' Module identifier under which grid layouts for this control are kept; both
    ''' AtivaConfiguracaoLayouts calls in Inicialize pass it.
    ''' </summary>
    Private Const Dictionary_ModuleId As Integer = 30463

#End Region

    ''' <summary>
    ''' Empty until Inicialize sets it. Every lookup query and library call in the control reads
    ''' this field when it runs, so the lazy loaders use whatever value it holds when they are first
    ''' evaluated.
    ''' </summary>
    Public Property ConnectionString As String = String.Empty

    Private button As EditorButton = New EditorButton
    Public Property UserID As Integer = 0
    Public Property UnitID As String = String.Empty

    ''' <summary>
    ''' Asks the library for the dictionary mode on every read instead of caching it. The row menu
    ''' uses it to decide whether the "Excluir do dicionário" item is offered.
    ''' </summary>
    Public ReadOnly Property DictionaryModeServer As Boolean
        Get
            Return Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.GetDictionaryMode(ConnectionString) = Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.EnumDictionaryMode.Server
        End Get
    End Property

    Dim EntId As Integer? = Nothing
    Dim CodeLang As String = Nothing

    ''' <summary>
    ''' Holds the outcome of the last save; the save handler replaces it at the start of each
    ''' attempt and inspects it after the writes and deletes.
    ''' </summary>
    Public auxBerror As New Lanletia.GalveTor.Shared.Libraries.BError
    ''' <summary>
    ''' Filled by LoadDictionary and wrapped, not copied, by the BindingList bound to the grid. Rows
    ''' the user adds or deletes therefore change this list itself, and the save handler selects
    ''' what to write from it by ID.
    ''' </summary>
    Dim Dictionaries As List(Of Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.Dictionary)
    ''' <summary>
    ''' Cada Id que nesta variável for adicionado indica uma alteração relativamente ao valor carregado da base de dados
    ''' </summary>
    ''' <remarks></remarks>
    Dim IdsParaGravar As New List(Of Integer)
    ''' <summary>
    ''' Cada Id que nesta variável for adicionado vai ser apagado da base de dados
    ''' </summary>
    ''' <remarks></remarks>
    Dim IdsParaApagar As New List(Of Integer)
    ''' <summary>
    ''' Only the most recently opened find and replace window is kept here; OnHandleDestroyed closes
    ''' that one.
    ''' </summary>
    Dim FindAndReplaceForm As FindAndReplaceForm = Nothing

#Region "Menus"

    ''' <summary>
    ''' Only builds the designer controls; the control has no data, columns or lookups until
    ''' Inicialize is called.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Order matters here. The context is stored first, then the lazy loaders are created, because
    ''' the column setup below reads Linguas, Entidades, Modulos and Listagens and so runs their
    ''' queries. The rows are loaded only after every column exists, and editing is enabled last. An
    ''' exception at any step is logged and not shown, which leaves the later steps undone.
    ''' </summary>
    Sub Inicialize(connString As String, currentUserId As Integer, currentUnitId As String, currentEntId As Integer?, currentCodeLang As String)
        Try
            ConnectionString = connString
            UserID = currentUserId
            UnitID = currentUnitId
            EntId = currentEntId
            CodeLang = currentCodeLang

            ' Each module's description gets a suffix. It is " (Win/Web)" when URLModulo is
            ' non-empty and the module has more than one EntradasMenu row, " (Web)" when URLModulo
            ' is non-empty otherwise, and " (Win)" in every other case. A NULL URLModulo fails the
            ' <> '' test and so gets " (Win)".
            _Modulos = New Lazy(Of List(Of ModuloHelper))(
                Function()
                    Dim sql As New Text.StringBuilder
                    sql.AppendLine(" SELECT ModuloID ")
                    sql.AppendLine(" 	,(Descr + ( ")
                    sql.AppendLine(" 		SELECT ( ")
                    sql.AppendLine(" 				CASE  ")
                    sql.AppendLine(" 					WHEN URLModulo <> '' ")
                    sql.AppendLine(" 						AND ( ")
                    sql.AppendLine(" 							SELECT count(1) ")
                    sql.AppendLine(" 							FROM EntradasMenu ")
                    sql.AppendLine(" 							WHERE ModuloID = modconfig.ModuloID ")
                    sql.AppendLine(" 							) > 1 ")
                    sql.AppendLine(" 						THEN ' (Win/Web)' ")
                    sql.AppendLine(" 					WHEN URLModulo <> '' ")
                    sql.AppendLine(" 						THEN ' (Web)' ")
                    sql.AppendLine(" 					ELSE ' (Win)' ")
                    sql.AppendLine(" 					END ")
                    sql.AppendLine(" 				) AS coiso ")
                    sql.AppendLine(" 		)) as Descricao ")
                    sql.AppendLine(" FROM modconfig ")
                    Return DBHelper.ExecuteDataSet(ConnectionString, sql.ToString).Tables(0).
                                AsEnumerable().
                                Select(Function(row) New ModuloHelper With {.Identifier = CInt(row("ModuloID")), .Description = BUtils.ACStr(row("Descricao"))}).ToList()
                End Function)

            ' Entity lookup: the numeric EntID is stored, and NomeComercial is shown.
            _Entidades = New Lazy(Of List(Of Lanletia.Shared.Libraries.Helpers.NumericHelper))(
                Function()
                    Return DBHelper.ExecuteDataSet(ConnectionString, "select EntID, NomeComercial from Ent").Tables(0).
                                AsEnumerable() _
                                .Select(Function(row) New Lanletia.Shared.Libraries.Helpers.NumericHelper With {.Identifier = CInt(row("EntID")), .Description = BUtils.ACStr(row("NomeComercial"))}) _
                                .ToList()
                End Function)

            ' Language lookup keyed by the text Code. It feeds the CodeLang column, the language
            ' combo, the translate check and the "replace language" submenu.
            _Linguas = New Lazy(Of List(Of Lanletia.Shared.Libraries.Helpers.StringHelper))(
                Function()
                    Return DBHelper.ExecuteDataSet(ConnectionString, "select Code, Descr from WLanguages").Tables(0).
                            AsEnumerable() _
                            .Select(Function(row) New Lanletia.Shared.Libraries.Helpers.StringHelper With {.Identifier = BUtils.ACStr(row("Code")), .Description = BUtils.ACStr(row("Descr"))}) _
                            .ToList()
                End Function)

            ' Listing lookup: ID is stored and Descr is shown in the ListagemID column.
            _Listagens = New Lazy(Of List(Of Lanletia.Shared.Libraries.Helpers.NumericHelper))(
                Function()
                    Return DBHelper.ExecuteDataSet(ConnectionString, "select ID, Descr from Listagem").Tables(0).
                            AsEnumerable() _
                            .Select(Function(row) New Lanletia.Shared.Libraries.Helpers.NumericHelper With {.Identifier = CInt(row("ID")), .Description = BUtils.ACStr(row("Descr"))}) _
                            .ToList()
                End Function)

            ' Enables saved grid layouts for this module and the current user.
            grdDictionaries.AtivaConfiguracaoLayouts(connString, Dictionary_ModuleId, "", currentUserId)
            grdDictionaries.SetBaseConfiguration()
            grdDictionariesView.OptionsView.ShowIndicator = True
            grdDictionariesView.OptionsView.ShowGroupPanel = True

            ' Hidden, but it must stay in the view, because CellValueChanged reads each row's ID
            ' through this field name.
            grdDictionariesView.AddColumn(New Extensions.Column With {.FieldName = "ID", .Caption = "ID", .Width = 80, .Visible = False})
            ' The cell stores the language Code (Identifier) and shows its Description. Reading
            ' Linguas here runs the language query for the first time.
            grdDictionariesView.AddColumn(New Extensions.Column With {.FieldName = "CodeLang", .Caption = My.Resources.Errors.CodeLang, .DataSource = Linguas, .ValueMember = "Identifier", .DisplayMember = "Description", .Width = 180, .Visible = True})
            grdDictionariesView.AddColumn(New Extensions.Column With {.FieldName = "Key", .Caption = My.Resources.Errors.Key, .Width = 250, .Visible = True})
            grdDictionariesView.AddColumn(New Extensions.Column With {.FieldName = "Value", .Caption = My.Resources.Errors.Value, .Width = 250, .Visible = True})
            grdDictionariesView.AddColumn(New Extensions.Column With {.FieldName = "EntID", .Caption = My.Resources.Errors.EntID, .DataSource = Entidades, .ValueMember = "Identifier", .DisplayMember = "Description", .Width = 80, .Visible = True})
            ' Unlike the other lookups, the unit list is fetched right away rather than lazily,
            ' and it is ordered by name before binding.
            grdDictionariesView.AddColumn(New Extensions.Column With {
                .FieldName = "UnitID",
                .Caption = My.Resources.Errors.UnitID,
                .DataSource = Lanletia.Shared.Libraries.Users.GetUnits(ConnectionString, New Lanletia.Shared.Libraries.Users.Unit.Filter).OrderBy(Function(f) f.Name).ToList,
                .ValueMember = "ID",
                .DisplayMember = "Name",
                .Width = 80,
                .Visible = True
            })
            ' The user list is likewise fetched right away and sorted by name; the cell stores the
            ' user ID.
            grdDictionariesView.AddColumn(New Extensions.Column With {
                .FieldName = "UserID",
                .Caption = My.Resources.Errors.UserID,
                .DataSource = Lanletia.Shared.Libraries.Users.GetUsers(ConnectionString, New Lanletia.Shared.Libraries.Users.User.Filter).OrderBy(Function(f) f.Name).ToList,
                .ValueMember = "ID",
                .DisplayMember = "Name",
                .Width = 80,
                .Visible = True
            })

            ' The plain ModuloID column is added first, and AddComboColumn then attaches the
            ' module list to the same field. The combo shows ModuloHelper.DisplayMember, so module
            ' 12 described as "Stock (Win)" appears as "12 - Stock (Win)".
            grdDictionariesView.AddColumn(New Extensions.Column With {.FieldName = "ModuloID", .Caption = My.Resources.Errors.ModuloID, .Width = 80, .Visible = True})
            grdDictionariesView.AddComboColumn("ModuloID", Modulos, "Identifier", "DisplayMember", (New Extensions.Column() {
                New Extensions.Column With {
                    .FieldName = "Identifier",
                    .Caption = "ID",
                    .Width = 60
                },
                New Extensions.Column With {
                    .FieldName = "Description",
                    .Caption = "Descrição",
                    .Width = 200
                }
            }).ToList(), Nothing, False, False, True)

            grdDictionariesView.AddColumn(New Extensions.Column With {.FieldName = "ListagemID", .Caption = My.Resources.Errors.ListagemID, .DataSource = Listagens, .ValueMember = "Identifier", .DisplayMember = "Description", .Width = 80, .Visible = True})
            grdDictionariesView.AddColumn(New Extensions.Column With {.FieldName = "ListagemPath", .Caption = My.Resources.Errors.ListagemPath, .Width = 80, .Visible = True})
            grdDictionariesView.AddColumn(New Extensions.Column With {.FieldName = "Sampling", .Caption = My.Resources.Errors.Sampling, .Width = 80, .Visible = True})
            ' The Origem column exists only when the library reports server mode; this is the same
            ' check DictionaryModeServer makes.
            If Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.GetDictionaryMode(ConnectionString) = Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.EnumDictionaryMode.Server Then
                grdDictionariesView.AddColumn(New Extensions.Column With {.FieldName = "Origem", .Caption = "Origem", .Width = 200, .Visible = True})
            End If

            ' The language chosen in this combo becomes the default CodeLang of new rows in
            ' InitNewRow. Null input is allowed so that no default can be picked.
            With comboLinguas
                .Initialize(Linguas, "Identifier", "Description", Nothing, False, True, 0)
                .Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
            End With

            ' Called again once all columns have been added.
            grdDictionaries.AtivaConfiguracaoLayouts(ConnectionString, Dictionary_ModuleId, "", currentUserId)
            LoadDictionary()

            ' Editing is switched on only after the rows are bound, and only if nothing above
            ' threw.
            grdDictionaries.AllowUpdate = True
            grdDictionaries.AllowDelete = True
            grdDictionaries.AllowNew = True

        Catch ex As Exception
            Lanletia.GalveTor.Shared.Libraries.BError.LogSystemError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' After the base load, form skins are enabled and a look-and-feel change is forced so the
    ''' control repaints with the current theme.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Force theme with DevExpress API
        DevExpress.Skins.SkinManager.EnableFormSkins()
        DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
    End Sub

    ''' <summary>
    ''' Fetches the entries again, replaces the shared list and rebinds the grid. The pending ID
    ''' queues are left as they are; the save handler empties them itself before it calls this.
    ''' </summary>
    Public Sub LoadDictionary()
        Dictionaries = Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.GetDictionariesToMaintenance(ConnectionString)

        ' This BindingList wraps Dictionaries directly, so grid additions and removals land in
        ' that list.
        Dim bDictionaries As New BindingList(Of Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.Dictionary)(Dictionaries)
        bDictionaries.AllowEdit = True
        bDictionaries.AllowRemove = True
        bDictionaries.AllowNew = True
        grdDictionaries.DataSource = bDictionaries
    End Sub

    ''' <summary>
    ''' The flow is: return early when nothing is queued, write the changed rows, delete the queued
    ''' IDs, then reload and report. Each queue is emptied only when no error has occurred up to
    ''' that point. On any error, e.Cancel is set to True and the grid keeps the user's edits. On
    ''' the early return, e.Cancel is left as it arrived.
    ''' </summary>
    Private Sub txtOkCancelOperation_SaveEvent(sender As Object, e As OkCancelOperation.OperationEventArgs) Handles txtOkCancelOperation.SaveEvent

        Try
            ' Nothing is queued when no cell has changed and no saved row has been deleted; only a
            ' warning is shown then.
            If Not IdsParaApagar.Any() AndAlso Not IdsParaGravar.Any Then
                MessageController.Instance.ShowMessage("Sem dados para gravar!",
                                                       MessageController.enumIcon.Warning)
                Return
            End If
            WaitFormController.Instance.ShowWaitForm()
            ' Each save starts with no errors, so those of an earlier save are not reported again.
            auxBerror = New Lanletia.GalveTor.Shared.Libraries.BError
            ' Rows are picked by ID from the shared list. If several added rows share one ID, a
            ' single queued entry picks them all; for example, two new rows with ID 0 and a queue
            ' of [0] are both saved. A queued row that was deleted from the grid is no longer in
            ' the list and is not written.
            Dim DictionariesToSave As New List(Of Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.Dictionary)
            If IdsParaGravar.Any Then
                DictionariesToSave = (From dicionario In Dictionaries
                                      Where IdsParaGravar.Contains(dicionario.ID)).ToList
            End If

            If DictionariesToSave.Any Then
                ' Replaces the fresh error object with the library's result, so only errors from
                ' this call, and from the deletes merged below, decide the outcome.
                auxBerror = Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.SetDictionariesManutencao(ConnectionString, DictionariesToSave, Nothing)
            End If
            'Limpar o estado de tudo 
            ' A refused save keeps its queue, so the next save tries those rows again.
            If auxBerror.HasNoErrors Then IdsParaGravar = New List(Of Integer)
            ' Each ID is deleted with its own call, and its errors are merged in; one failing
            ' delete does not stop the remaining ones.
            If IdsParaApagar.Any() Then
                'Vou apagar os que foram marcados para apagar 
                For Each id In IdsParaApagar
                    auxBerror.Merge(Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.DeleteDictionary(ConnectionString, id))
                Next
            End If
            ' Errors from the write step carry into this check. So a failed write also keeps the
            ' delete queue, and the next save repeats those deletes.
            If auxBerror.HasNoErrors Then IdsParaApagar = New List(Of Integer)
            ' The grid is reloaded only on full success; after a failure the unsaved edits stay
            ' visible so the user can correct them.
            If auxBerror.HasNoErrors Then
                LoadDictionary()
            End If
            WaitFormController.Instance.CloseWaitForm()
            If auxBerror.HasNoErrors Then
                MessageController.Instance.ShowMessage(My.Resources.Errors.MsgSaveOK,
                                                       MessageController.enumIcon.Information)
                ' After a successful save, the shared DictionaryController is told to reload its
                ' translation dictionaries.
                DictionaryController.Instance.ReloadDictionariesToTranslate()
            Else
                ' Only errors of type Validate are put in the message.
                MessageController.Instance.ShowMessage(auxBerror.GetErrorsAsString(Lanletia.GalveTor.Shared.Libraries.BError.enumErrorType.Validate),
                                                           MessageController.enumIcon.Error)
            End If
            ' Cancel is True whenever any write or delete reported an error, and False only when
            ' everything succeeded.
            If auxBerror.HasNoErrors Then
                e.Cancel = False
            Else
                e.Cancel = True
            End If
        Catch ex As Exception
            ' An unexpected exception is logged, the wait form is closed and the operation is
            ' cancelled. Queues emptied before the exception stay empty, and the others are kept.
            Lanletia.GalveTor.Shared.Libraries.BError.LogSystemError(ex)
            WaitFormController.Instance.CloseWaitForm()
            e.Cancel = True
        End Try
    End Sub

    ''' <summary>
    ''' Only rows with an ID above zero are queued for deletion, because rows with ID zero or below
    ''' are simply dropped from the grid and the bound list. Removing a row from the list also keeps
    ''' any pending edit on it from being written.
    ''' </summary>
    Private Sub grdDictionariesView_KeyUp(sender As Object, e As KeyEventArgs) Handles grdDictionariesView.KeyUp
        If e.KeyCode = Keys.Delete AndAlso grdDictionariesView.SelectedRowsCount > 0 Then
            ' The row handles are read before DeleteSelectedRows runs, since the handles change
            ' once rows are removed.
            Dim SelectedRows As Integer() = grdDictionariesView.GetSelectedRows()
            For Each row In SelectedRows
                Dim ItemToDelete As Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.Dictionary = grdDictionariesView.GetRow(row)
                If ItemToDelete IsNot Nothing AndAlso ItemToDelete.ID > 0 Then
                    IdsParaApagar.Add(ItemToDelete.ID)
                End If
            Next
            grdDictionariesView.DeleteSelectedRows()
            grdDictionaries.RefreshDataSource()
        End If
    End Sub

    ''' <summary>
    ''' The user's edits and every SetRowCellValue call in this control raise this event. A row is
    ''' queued once however many of its cells change; editing Key and then Value of row 57 leaves
    ''' the queue at [57].
    ''' </summary>
    Private Sub grdDictionariesView_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles grdDictionariesView.CellValueChanged
        'PODE HAVER VARIAS LINHAS ALTERADAS

        'Recupero o ID da linha que foi alterada
        Dim ID As Integer = grdDictionariesView.GetRowCellValue(e.RowHandle, "ID")

        'Se não foi adicionada ainda adicino agora para o save
        If Not IdsParaGravar.Contains(ID) Then
            IdsParaGravar.Add(ID)
        End If
    End Sub

    ''' <summary>
    ''' The defaults are applied in order, and a later one overrides an earlier one. With the
    ''' "suggest current user" box ticked, a current user of 7 and the UserID column filtered to 3,
    ''' the new row ends with UserID 3. Each SetRowCellValue here raises CellValueChanged, so the
    ''' new row's ID is queued for the save.
    ''' </summary>
    Private Sub grdDictionariesView_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles grdDictionariesView.InitNewRow
        If BUtils.ACBool(txtSugereUtilizadorAtual.EditValue) Then
            grdDictionariesView.SetRowCellValue(e.RowHandle, grdDictionariesView.Columns("UserID"), DictionaryController.Instance.GetUserID())
        End If
        If grdDictionariesView.Columns("UserID").FilterInfo.Value IsNot Nothing Then
            grdDictionariesView.SetRowCellValue(e.RowHandle, grdDictionariesView.Columns("UserID"), grdDictionariesView.Columns("UserID").FilterInfo.Value)

        End If
        If grdDictionariesView.Columns("UnitID").FilterInfo.Value IsNot Nothing Then
            grdDictionariesView.SetRowCellValue(e.RowHandle, grdDictionariesView.Columns("UnitID"), grdDictionariesView.Columns("UnitID").FilterInfo.Value)
        End If
        ' The language picked in comboLinguas becomes the new row's CodeLang; when the combo is
        ' empty, the row's language is left unset.
        If Not String.IsNullOrEmpty(comboLinguas.EditValue) Then
            grdDictionariesView.SetRowCellValue(e.RowHandle, grdDictionariesView.Columns("CodeLang"), comboLinguas.EditValue)
        End If

    End Sub
#End Region

#Region "Tratar Eventos dos menus"

    ''' <summary>
    ''' Only row menus opened over a column are changed. For every column except
    ''' "Language.Description", the default items are removed and replaced with this control's own
    ''' items.
    ''' </summary>
    Private Sub grdDictionariesView_PopupMenuShowing(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles grdDictionariesView.PopupMenuShowing
        Dim view As GridView = CType(sender, GridView)
        If (e.MenuType = GridMenuType.Row) AndAlso (Not e.HitInfo.Column Is Nothing) Then
            Dim row As Integer = e.HitInfo.RowHandle
            If e.HitInfo.Column.FieldName <> "Language.Description" Then
                e.Menu.Items.Clear()
                ' Over the new-item row, the pending new row is committed and the menu is left
                ' with no items.
                If view.IsNewItemRow(row) Then
                    view.UpdateCurrentRow()
                    Exit Sub
                End If

                e.Menu.Items.Add(CreateMenuItem(view,
                     My.Resources.Errors.Traduzir,
                     Lanletia.QuavaTia.Imagens.UtilidadesImagem.GetDevExpressIcone("Viewonweb"),
                     MenuColumnInfo.EnumOperation.Translate))
                e.Menu.Items.Add(CreateMenuItem(view,
                     My.Resources.Errors.LocalizarESubstituir,
                     Lanletia.QuavaTia.Imagens.UtilidadesImagem.GetDevExpressIcone("replace"),
                     MenuColumnInfo.EnumOperation.FindAndReplace))

                ' The submenu gets one child per language, and each child's Tag is the operation
                ' number, a "|" and the language Code (for example "3|" followed by the Code).
                ' OnMenuItemClick splits that text back apart.
                Dim replaceLanguagesMenu As New DXSubMenuItem(DictionaryController.Instance.GetDictionaryValue(My.Resources.Errors.ReplaceLanguage))
                replaceLanguagesMenu.Image = Lanletia.QuavaTia.Imagens.UtilidadesImagem.GetDevExpressIcone("Language")
                replaceLanguagesMenu.Tag = MenuColumnInfo.EnumOperation.ReplaceLanguage

                For Each lString In _Linguas.Value
                    Dim menuitem = New DXMenuItem(lString.Description, AddressOf OnMenuItemClick)
                    menuitem.Tag = CStr(replaceLanguagesMenu.Tag) & "|" & lString.Identifier
                    replaceLanguagesMenu.Items.Add(menuitem)
                Next

                e.Menu.Items.Add(replaceLanguagesMenu)
                ' Exclusion is offered only in server dictionary mode.
                If DictionaryModeServer Then
                    e.Menu.Items.Add(CreateMenuItem(view,
                    "Excluir do dicionário",
                    Lanletia.QuavaTia.Imagens.UtilidadesImagem.GetDevExpressIcone("Delete"),
                    MenuColumnInfo.EnumOperation.ExcludeFromDictionary))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The item's checked state copies the view's AllowCellMerge option. The Tag holds the
    ''' operation, which OnMenuItemClick turns to text and parses back to a number.
    ''' </summary>
    Private Function CreateMenuItem(view As GridView, caption As String, image As Image, operation As MenuColumnInfo.EnumOperation) As DXMenuCheckItem
        Dim mitem As New DXMenuCheckItem(caption, view.OptionsView.AllowCellMerge, image, AddressOf OnMenuItemClick)
        mitem.Tag = operation
        Return mitem
    End Function

    ''' <summary>
    ''' The first part of the Tag is the operation number; the second, present only on language
    ''' items, is the target language Code. The selection is read when the item is clicked, not when
    ''' the menu was opened.
    ''' </summary>
    Private Sub OnMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim myTag() As String = Split(CStr(CType(sender, DXMenuItem).Tag), "|")
        Dim op As MenuColumnInfo.EnumOperation = CInt(myTag(0))
        Dim selectedRows As Integer() = grdDictionariesView.GetSelectedRows()

        Select Case op
            Case MenuColumnInfo.EnumOperation.Translate
                TranslateOperation(selectedRows)
            Case MenuColumnInfo.EnumOperation.FindAndReplace
                FindAndReplaceOperation()
            Case MenuColumnInfo.EnumOperation.ReplaceLanguage
                ReplaceLanguageOperation(myTag, selectedRows)
            Case MenuColumnInfo.EnumOperation.ExcludeFromDictionary
                ExcludeFromDictionaryOperation()

        End Select
    End Sub

    ''' <summary>
    ''' A new non-modal window is created on each use and handed the grid view. The field keeps only
    ''' the latest one.
    ''' </summary>
    Private Sub FindAndReplaceOperation()
        Try
            Me.FindAndReplaceForm = New FindAndReplaceForm(grdDictionariesView)
            Me.FindAndReplaceForm.Show()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Works on the rows selected at click time and refreshes the grid afterwards, even when
    ''' nothing was selected.
    ''' </summary>
    Private Sub TranslateOperation(selectedRow() As Integer)
        If selectedRow.Any() Then
            For Each row In selectedRow
                Dim item As Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.Dictionary = grdDictionariesView.GetRow(row)
                ' Rows without a language, or with one not in the list, are skipped; the text sent
                ' for translation is the Key, not the current Value.
                If item IsNot Nothing AndAlso Not String.IsNullOrEmpty(item.CodeLang) AndAlso Linguas.Any(Function(f) f.Identifier = item.CodeLang) Then
                    ' The source language is always pt-PT and the target is the row's own
                    ' CodeLang; the row's Value is overwritten through the grid, so the row is
                    ' queued for the save.
                    grdDictionariesView.SetRowCellValue(row, "Value", Lanletia.QuavaTia.Dictionary.Libraries.Translation.Translate(
                                            "pt-PT",
                                            Linguas.FirstOrDefault(Function(f) f.Identifier = item.CodeLang).Identifier,
                                            item.Key
                                            ))
                End If
            Next
        End If
        grdDictionaries.RefreshDataSource()
    End Sub

    ''' <summary>
    ''' A Tag split into fewer than two parts carries no language Code, so nothing is changed. For
    ''' example, "3|" plus a Code splits into two parts, and every selected row gets that Code.
    ''' </summary>
    Private Sub ReplaceLanguageOperation(myTag() As String, selectedRow() As Integer)
        If myTag.Length > 1 Then

            If selectedRow.Any() Then
                For Each row In selectedRow
                    Dim item As Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.Dictionary = grdDictionariesView.GetRow(row)
                    ' Set through the grid, so the row is queued for the save.
                    grdDictionariesView.SetRowCellValue(row, "CodeLang", myTag(1))
                Next
            End If
            grdDictionaries.RefreshDataSource()
        End If
    End Sub

    ''' <summary>
    ''' Unlike the Delete key, this takes effect at once. The selected Keys are sent straight to the
    ''' library as excluded, and the rows leave the grid and the bound list without being added to
    ''' the delete queue, so the next save does not touch them.
    ''' </summary>
    Private Sub ExcludeFromDictionaryOperation()
        If grdDictionariesView.SelectedRowsCount > 0 Then
            Dim SelectedKeys As New List(Of String)
            Dim SelectedRows As Integer() = grdDictionariesView.GetSelectedRows()
            For Each row In SelectedRows
                Dim ItemToDelete As Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.Dictionary = grdDictionariesView.GetRow(row)
                SelectedKeys.Add(ItemToDelete.Key)
            Next
            If SelectedKeys.Any Then
                Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.SetDictionariesExcluded(ConnectionString, SelectedKeys)
            End If

            grdDictionariesView.DeleteSelectedRows()
            grdDictionaries.RefreshDataSource()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Closes the latest find and replace window so it does not stay open after this control's
    ''' handle is destroyed.
    ''' </summary>
    Protected Overrides Sub OnHandleDestroyed(e As EventArgs)
        If Not IsNothing(FindAndReplaceForm) Then
            FindAndReplaceForm.Close()
        End If
        MyBase.OnHandleDestroyed(e)
    End Sub

    Class LanguageHelper

        Public Property Identifier As Integer = 0
        Public Property Description As String = String.Empty
        Public Property Code As String = String.Empty

    End Class

    ''' <summary>
    ''' Module list item whose DisplayMember joins the ID and the description. Identifier 12 with
    ''' Description "Stock (Win)" gives "12 - Stock (Win)", the text the ModuloID combo shows.
    ''' </summary>
    Class ModuloHelper
        Inherits Lanletia.Shared.Libraries.Helpers.NumericHelper

        Public ReadOnly Property DisplayMember As String
            Get
                Return String.Format("{0} - {1}", MyBase.Identifier, MyBase.Description)
            End Get
        End Property

    End Class

#Region "Propriedades"

    ''' <summary>
    ''' Reading any of these lookup properties before Inicialize fails, because its Lazy field is
    ''' still Nothing. The first read runs the query once, and later reads return the same list. If
    ''' the query throws, Lazy stores that exception and throws it again on later reads.
    ''' </summary>
    ReadOnly Property Entidades As List(Of Lanletia.Shared.Libraries.Helpers.NumericHelper)
        Get
            Return _Entidades.Value
        End Get
    End Property
    Private _Entidades As Lazy(Of List(Of Lanletia.Shared.Libraries.Helpers.NumericHelper))

    ReadOnly Property Linguas As List(Of Lanletia.Shared.Libraries.Helpers.StringHelper)
        Get
            Return _Linguas.Value
        End Get
    End Property
    Private _Linguas As Lazy(Of List(Of Lanletia.Shared.Libraries.Helpers.StringHelper))

    ReadOnly Property Listagens As List(Of Lanletia.Shared.Libraries.Helpers.NumericHelper)
        Get
            Return _Listagens.Value
        End Get
    End Property
    Private _Listagens As Lazy(Of List(Of Lanletia.Shared.Libraries.Helpers.NumericHelper))

    ReadOnly Property Modulos As List(Of ModuloHelper)
        Get
            Return _Modulos.Value
        End Get
    End Property
    Private _Modulos As Lazy(Of List(Of ModuloHelper))

    ''' <summary>
    ''' The operation numbers run from 1 to 4. They are written into menu Tags as text and parsed
    ''' back with CInt, so the Tag format and this numbering must stay in step.
    ''' </summary>
    Class MenuColumnInfo
        Enum EnumOperation
            Translate = 1
            FindAndReplace
            ReplaceLanguage
            ExcludeFromDictionary
        End Enum
    End Class

#End Region

End Class
