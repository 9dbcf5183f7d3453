' Translates user-interface text through a DictionaryStorage loaded for one user, unit, entity and
' language. When a text has no translation, it can send that text with context to a
' PostDictionaryEntriesService. One shared controller is built by Initialize and reached through
' Instance. Until then the shared controller is uninitialized, so GetDictionaryValue has no
' storage to search and no service to post to. GetDictionaryValue is the lookup behind every
' TranslateControl overload, TranslateForm and the context-menu walk, which write its result back
' to Text, captions or tooltips. Controls reached under a module are remembered in
' treatedControls, and later calls skip them until FechaModulo drops that module.
Imports Lanletia.QuavaTia.Dictionary.Libraries
Imports Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.Dictionary
Imports Lanletia.QuavaTia.Dictionary.Libraries.Services
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.GalveTor.Shared.Libraries.BUtils
Imports Lanletia.GalveTor.Shared.Libraries.Exceptions
Imports Lanletia.Shared.Libraries
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Runtime.CompilerServices

Public Class DictionaryController

    ''' <summary>
    ''' ModuloID, ListagemID and ListagemPath are the context passed to DictionaryStorage.Translate
    ''' on every lookup. ListagemID and ListagemEspecifica are also handed to the storage whenever
    ''' it is loaded.
    ''' </summary>
    Private ModuloID As Integer?
    Private ListagemID As Integer?
    Private ListagemEspecifica As Boolean = False
    Private ListagemPath As String = Nothing

#Region "Fields"
    ''' <summary>
    ''' The shared controller starts uninitialized: isInitialized False skips the load, so
    ''' DictionaryStorage and SyncService stay Nothing until Initialize replaces it.
    ''' </summary>
    Private Shared currentController As New DictionaryController(False, String.Empty, 0, String.Empty, Nothing, String.Empty, Nothing, False)
    Private Property UserId As Integer = 0
    Private Property UnitId As String = Nothing
    Private Property CodeLang As String = Nothing
    Private Property EntId As Integer? = Nothing
    Private Property Keys As List(Of String) = Nothing
    Private Property ConnectionString As String = String.Empty
    Private Property IsInitialized As Boolean = False
    Public Property DictionaryStorage As DictionaryStorage
    ''' <summary>
    ''' Maps each module control to the controls already translated under it. Entries only grow as
    ''' new controls are reached and are removed only by FechaModulo.
    ''' </summary>
    Private treatedControls As New Dictionary(Of Control, List(Of Control))
    Private Property SyncService As PostDictionaryEntriesService
    Private Property PostUntranslatedEntrysConfiguration As String = Nothing
    Public ReadOnly Property PostUntranslatedEntrysConfigurationActive As Boolean
        Get
            ' The setting is read lazily and cached, but an empty or missing value is read again
            ' from configuration on every access. Only the exact string "1" turns posting on.
            If String.IsNullOrEmpty(Me.PostUntranslatedEntrysConfiguration) Then
                Me.PostUntranslatedEntrysConfiguration = BUtils.ACStr(Configurations.GetValorChave(Me.ConnectionString, "Dictionary", "PostUntranslatedEntrys"))
            End If
            Return Me.PostUntranslatedEntrysConfiguration = "1"
        End Get
    End Property

    ''' <summary>
    ''' Full type names compared against a form's parent and grandparent types (and, for pop-ups,
    ''' its own type) to decide whether the form acts as its own module when no module is given.
    ''' </summary>
    Private MainForms As List(Of String) = {"AMS_Framework.AForm", "Lanletia.FrameWork.Formulario.FormGeral"}.ToList
    Private PopUpForms As List(Of String) = {"RalraVan.CommonComponents.APopUpForm"}.ToList
#End Region

#Region "Constructors"
    ' Private constructor to prevent external instantiation
    Private Sub New(isInitialized As Boolean,
                    connectionString As String,
                    userId As Integer,
                    unitId As String,
                    entId As Integer?,
                    codeLang As String,
                    listagemID As Integer?,
                    listagemEspecifica As Boolean)

        ' Delegates to the full constructor with Keys set to Nothing.
        Me.New(isInitialized, connectionString, userId, unitId, entId, codeLang, Nothing, listagemID, listagemEspecifica)

    End Sub
    Private Sub New(isInitialized As Boolean, connectionString As String, userId As Integer, unitId As String, entId As Integer?, codeLang As String, keys As List(Of String), listagemID As Integer?, listagemEspecifica As Boolean)
        Me.IsInitialized = isInitialized
        Me.ConnectionString = connectionString
        Me.UserId = userId
        Me.UnitId = unitId
        Me.EntId = entId
        Me.CodeLang = codeLang
        Me.Keys = keys
        Me.ListagemID = listagemID
        Me.ListagemEspecifica = listagemEspecifica

        ' Only an initialized controller loads the storage. It creates the sync service only when
        ' posting is active and an endpoint is configured; otherwise SyncService stays Nothing and
        ' GetDictionaryValue never posts.
        If isInitialized Then
            LoadDictionariesToTranslate()
            If Me.PostUntranslatedEntrysConfigurationActive Then
                Dim endpoint As String = BUtils.ACStr(Configurations.GetValorChave(connectionString, "Dictionary", "EndpointAddress"))
                If Not String.IsNullOrEmpty(endpoint) Then
                    Me.SyncService = New PostDictionaryEntriesService(endpoint,
                                                                      BUtils.ACStr(Configurations.GetValorChave(connectionString, "Dictionary", "AuthenticationToken")),
                                                                      codeLang)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds only the storage from the current field values; the sync service is kept as it is.
    ''' </summary>
    Public Sub ReloadDictionariesToTranslate()
        LoadDictionariesToTranslate()
    End Sub

#Region "DictionariesLoad"
    Private Sub LoadDictionariesToTranslate()
        ' Each load builds a new DictionaryStorage from the current fields, so a ListagemID set
        ' through SetListagemID is used by the next reload.
        Me.DictionaryStorage = New DictionaryStorage(ConnectionString, UserId, BUtils.ACStr(UnitId), EntId, CodeLang, Keys, ListagemID, ListagemEspecifica)
    End Sub
#End Region

    ' Public constructor to allow instantiation with specific parameters
    Public Sub New(connectionString As String, userID As Integer, unitID As String, entID As Integer, languageCode As String, translatableText As List(Of String), listagemId As Integer?, listagemEspecifica As Boolean)
        ' Always builds an initialized controller; entID widens to the nullable parameter.
        MyClass.New(True, connectionString, userID, unitID, entID, languageCode, translatableText, listagemId, listagemEspecifica)
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Replaces the shared controller with a freshly built one. The storage load and the
    ''' configuration reads run in the constructor, before Instance returns the new controller.
    ''' </summary>
    Public Shared Sub Initialize(connectionString As String,
                                 userId As Integer,
                                 unitId As String,
                                 entId As Integer?,
                                 codeLang As String,
                                 keys As List(Of String))
        ' Now initialize the instance
        SyncLock currentController
            currentController = New DictionaryController(True, connectionString, userId, unitId, entId, codeLang, keys, Nothing, False)
        End SyncLock
    End Sub
    Public Shared Sub Initialize(connectionString As String, userId As Integer, unitId As String, entId As Integer?, codeLang As String)

        ' Same as above, with no key list.
        Initialize(connectionString, userId, unitId, entId, codeLang, Nothing)

    End Sub

    ''' <summary>
    ''' The setter lets callers put in place a controller built with the public constructor instead
    ''' of Initialize.
    ''' </summary>
    Public Shared Property Instance As DictionaryController
        Get
            Return currentController
        End Get
        Set(value As DictionaryController)
            currentController = value
        End Set
    End Property

    ''' <summary>
    ''' Calls DictionaryStorage directly, so it needs a loaded storage. GetDictionaryValue only
    ''' calls it after HasTranslation succeeds.
    ''' </summary>
    Public Function Translate(key As String) As String

        Return DictionaryStorage.Translate(key, ModuloID, ListagemID, ListagemPath)

    End Function

    Public Function GetDictionaryValue(key As String) As String
        Try
            ' Empty texts, and anything Date.TryParse accepts in the current culture, are returned
            ' as they are and are never looked up or posted.
            If String.IsNullOrEmpty(key) OrElse IsDate(key) Then
                Return key
            End If

            Dim parsedKey = ParseKey(key)

            ' Check if the key is already translated
            If Me.DictionaryStorage IsNot Nothing AndAlso Me.DictionaryStorage.HasTranslation(parsedKey) Then
                Return Me.Translate(key)
            End If

            ' An untranslated key is posted only when the language is not pt-PT, a sync service
            ' exists, posting is active and the parsed key is not numeric. The second argument
            ' carries ModuloID, the SQL server and database from the connection string, the
            ' Windows user name and the machine name as context.
            If Me.CodeLang <> "pt-PT" AndAlso Me.SyncService IsNot Nothing AndAlso PostUntranslatedEntrysConfigurationActive AndAlso Not IsNumeric(parsedKey) Then
                Dim builder As New Microsoft.Data.SqlClient.SqlConnectionStringBuilder(Me.ConnectionString)
                Me.SyncService.PushTranslation(key,
                                               BUtils.ACStr(String.Format("ModuloID: " & BUtils.ACStrNullable(ModuloID) & " | Servidor: " & builder.DataSource & " | Base de Dados: " & builder.InitialCatalog & " | Utilizador PC: " & Environment.UserName & " | Nome PC: " & Environment.MachineName))
                                               )
            End If

            ' Without a translation the original text comes back, so callers leave the control's
            ' text as it was.
            Return key
        Catch ex As Exception
            ' Any failure in parsing, lookup or posting reaches the caller as a BErrorException
            ' wrapping the original exception.
            Throw New BErrorException(ex)
        End Try
    End Function

    Public Function IsDate(ByVal input As String) As Boolean
        Dim d As Date
        Return Date.TryParse(input, d)
    End Function

    ''' <summary>
    ''' Returns value when key equals treatedKey; otherwise it replaces the first occurrence of
    ''' treatedKey in key. Example: key "Total: 5 items", treatedKey "5" and value "7" give index 7,
    ''' so Substring(0, 7) &amp; "7" &amp; Substring(8) yields "Total: 7 items".
    ''' </summary>
    Public Shared Function GetValue(key As String, treatedKey As String, value As String) As String

        If key.Equals(treatedKey, StringComparison.InvariantCulture) Then
            Return value
        End If

        Dim index As Integer = key.IndexOf(treatedKey)

        Return key.Substring(0, index) & value & key.Substring(index + treatedKey.Length)

    End Function

    ''' <summary>
    ''' Returns False on the shared controller until Initialize has run.
    ''' </summary>
    Public Function HasTranslationData() As Boolean
        Return DictionaryStorage IsNot Nothing
    End Function

#End Region

#Region "Translate Window"
    ''' <summary>
    ''' These context values apply to every later lookup on this controller, not only to one form.
    ''' </summary>
    Public Sub SetModuloID(moduloID As Integer?)
        Me.ModuloID = moduloID
    End Sub

    Public Sub SetListagemID(listagemID As Integer?)
        Me.ListagemID = listagemID
    End Sub

    Public Sub SetListagemPath(listagemPath As String)
        Me.ListagemPath = listagemPath
    End Sub

    Public Function GetUserID() As Integer
        Return UserId
    End Function

    Public Function GetModuloID() As Integer?
        Return ModuloID
    End Function

    ''' <summary>
    ''' Uses the control as its own module, so a second call on the same form skips controls already
    ''' done. Context menus are not in the Controls tree, so for a Form they are found separately.
    ''' </summary>
    Public Sub TranslateForm(ByRef control As Control)
        TranslateControl(control, control)
        If TypeOf control Is Form Then
            Me.TranslateContextMenus(control)
        End If
    End Sub

    ''' <summary>
    ''' Forgets which controls were translated for this module, so a later TranslateControl on it
    ''' looks them up again. It also drops the references held for them.
    ''' </summary>
    Public Sub FechaModulo(modulo As Control)

        If Me.treatedControls.ContainsKey(modulo) Then
            Me.treatedControls.Remove(modulo)
        End If

    End Sub

    ''' <summary>
    ''' The module is ignored and toolbar tools are not tracked, so each call looks up every caption
    ''' again, including ones already translated.
    ''' </summary>
    Public Sub TranslateControl(ByRef control As UltraToolbarsManager, modulo As Control)
        TranslateControl(control)
    End Sub

    Public Sub TranslateControl(ByRef control As UltraToolbarsManager)

        ' Walks every tool in the manager's Tools collection and replaces its shared caption, then
        ' every ribbon tab caption and the captions of its groups.
        Dim enumerator = control.Tools.GetEnumerator

        While enumerator.MoveNext

            Dim tool = enumerator.Current

            tool.SharedProps.Caption = GetDictionaryValue(tool.SharedProps.Caption)

        End While

        For Each t In control.Ribbon.Tabs

            t.Caption = GetDictionaryValue(t.Caption)

            For Each g In t.Groups

                g.caption = GetDictionaryValue(g.Caption)

            Next

        Next

    End Sub

    ''' <summary>
    ''' The module is ignored; tool-strip items are never tracked.
    ''' </summary>
    Public Sub TranslateControl(ByRef control As System.Windows.Forms.ToolStripLabel, modulo As Control)
        TranslateControl(control)
    End Sub

    Public Sub TranslateControl(ByRef control As System.Windows.Forms.ToolStripLabel)

        ' Text and tooltip are trimmed before the lookup, so surrounding spaces are lost even when
        ' no translation is found.
        control.Text = GetDictionaryValue(Trim(control.Text))
        control.ToolTipText = GetDictionaryValue(Trim(control.ToolTipText))

    End Sub

    Public Sub TranslateControl(ByRef control As System.Windows.Forms.ToolStripButton, modulo As Control)
        TranslateControl(control)
    End Sub

    Public Sub TranslateControl(ByRef control As System.Windows.Forms.ToolStripButton)

        ' Uses the same trimming as the label overload.
        control.Text = GetDictionaryValue(Trim(control.Text))
        control.ToolTipText = GetDictionaryValue(Trim(control.ToolTipText))

    End Sub

    ''' <summary>
    ''' With no module, only a main or pop-up form becomes one. Any other control is translated
    ''' without tracking, so repeated calls repeat the lookups.
    ''' </summary>
    Public Sub TranslateControl(ByRef control As Control)
        TranslateControl(control, Nothing)
    End Sub

    ''' <summary>
    ''' Translates the control's text and those of the controls inside it. A control is translated once per module
    ''' (the form it belongs to; FechaModulo forgets the module), so texts already translated are not looked up again.
    ''' Without a module, a main or pop-up form is its own module.
    ''' </summary>
    Public Sub TranslateControl(ByRef control As Control, modulo As Control)
        If control Is Nothing Then Exit Sub
        If modulo Is Nothing AndAlso (IsMainForm(control) OrElse IsPopUpForm(control)) Then modulo = control
        If modulo IsNot Nothing Then
            If Not Me.treatedControls.ContainsKey(modulo) Then Me.treatedControls.Add(modulo, New List(Of Control))
            ' A control already listed is skipped together with all its children, because the
            ' recursion below is never reached.
            If Me.treatedControls(modulo).Contains(control) Then Exit Sub
            Me.treatedControls(modulo).Add(control)
        End If
        Translate(control)
        ' Children get the same module, so a whole form's tree is tracked under one key.
        For Each filho As Control In control.Controls
            Dim controloFilho = filho
            TranslateControl(controloFilho, modulo)
        Next
    End Sub

    Private Sub Translate(ByRef control As Control)

        ' The text is written back only when the result is non-empty and different, so an
        ' unchanged text is never assigned again.
        Dim translatedText = GetDictionaryValue(control.Text)

        If Not String.IsNullOrEmpty(translatedText) AndAlso translatedText <> control.Text Then
            control.Text = translatedText
        End If

    End Sub

    Private Function IsMainForm(ByRef control As Control) As Boolean

        ' Compares the full names of the parent and grandparent types, so a form derived from a
        ' listed base one level further down still counts. Deeper derivation does not count.
        Return MainForms.Contains(control.GetType().BaseType.ToString()) OrElse MainForms.Contains(control.GetType().BaseType.BaseType.ToString())

    End Function

    Private Function IsPopUpForm(ByRef control As Control) As Boolean

        ' Pop-ups also match on their own type name, so an instance of a listed class itself
        ' counts.
        Return PopUpForms.Contains(control.GetType().BaseType.ToString()) OrElse
               PopUpForms.Contains(control.GetType().BaseType.BaseType.ToString()) OrElse
               PopUpForms.Contains(control.GetType().ToString())

    End Function

    Private Sub TranslateContextMenus(control As Form)

        ' Reads the form's instance and static fields of every visibility, because context menus
        ' are held in fields and are not in the Controls collection.
        Dim controlFields = control.GetType().GetFields(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic)

        If controlFields Is Nothing Then Exit Sub

        ' Only fields declared exactly as ContextMenu or ContextMenuStrip match; a field typed as
        ' a subclass or as Object is skipped.
        controlFields.Where(Function(f) f.FieldType Is GetType(System.Windows.Forms.ContextMenu) OrElse f.FieldType Is GetType(System.Windows.Forms.ContextMenuStrip)).ToList _
            .ForEach(Sub(field)
                         ' A field holding Nothing makes GetType fail inside
                         ' TranslateNonControlObject, which logs the error; the remaining fields
                         ' are still processed.
                         Dim contextMenu = field.GetValue(control)

                         Me.TranslateNonControlObject(contextMenu)
                     End Sub)

    End Sub

    ''' <summary>
    ''' A late-bound walk chosen by the exact runtime type name, so subclasses and other item kinds
    ''' such as separators fall to Case Else and are left untouched.
    ''' </summary>
    Private Sub TranslateNonControlObject(ByRef control As Object)
        Try

            Select Case control.GetType().ToString()
                Case "System.Windows.Forms.ContextMenu"

                    ' Menus recurse through their items. Each recursive call has its own Try, so a
                    ' failing item is logged and its siblings are still processed.
                    If IsNothing(control.MenuItems) Then Exit Select

                    For Each mi In control.MenuItems

                        Me.TranslateNonControlObject(mi)

                    Next

                Case "System.Windows.Forms.MenuItem"
                    ' A classic menu item is translated, then its own submenu items are walked.
                    control.Text = Me.GetDictionaryValue(control.Text)
                    If IsNothing(control.MenuItems) Then Exit Select
                    For Each mi In control.MenuItems
                        Me.TranslateNonControlObject(mi)
                    Next
                Case "System.Windows.Forms.ContextMenuStrip"

                    If IsNothing(control.Items) Then Exit Select

                    For Each mi In control.Items
                        Me.TranslateNonControlObject(mi)
                    Next

                Case "System.Windows.Forms.ToolStripMenuItem"
                    control.Text = Me.GetDictionaryValue(control.Text)
                    control.ToolTipText = Me.GetDictionaryValue(control.ToolTipText)
                Case Else

            End Select
        Catch ex As Exception
            ' Errors are logged and not rethrown, so a menu failure does not reach the caller of
            ' TranslateForm.
            BError.LogSystemError(ex)
        End Try
    End Sub
#End Region


End Class
