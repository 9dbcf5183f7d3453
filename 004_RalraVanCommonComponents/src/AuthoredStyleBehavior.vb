' Adds a "rewrite as" submenu to rich text and memo editors, with one entry for each author listed
' in AutoresReescrita. Choosing an entry reads the editor's current text through the behavior
' source. It wraps that text with the author name in an AuthoredStyleRequest and runs the
' extension registered for that request type. The two source classes at the end only bind a
' RichEditControl or a MemoEdit to the shared base sources, so the behavior can read and change
' their text.
Imports DevExpress.AIIntegration
Imports DevExpress.AIIntegration.Extensions
Imports DevExpress.Utils.Behaviors
Imports DevExpress.AIIntegration.WinForms
Imports DevExpress.XtraRichEdit.API.Native
Imports RalraVan.ExtensionMethods
Imports System.Windows.Forms
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraRichEdit

Public Class AuthoredStyleBehavior
    Inherits DevExpress.AIIntegration.WinForms.ChangeTextBehaviorBase

#Region "Properties"

    ''' <summary>
    ''' Holds the semicolon-separated author names, which are read each time the menu item is built.
    ''' Nothing or an empty string gives an empty submenu.
    ''' </summary>
    Private _AutoresReescrita As String
    Public Property AutoresReescrita() As String
        Get
            Return _AutoresReescrita
        End Get
        Set(ByVal value As String)
            _AutoresReescrita = value
        End Set
    End Property

#End Region

#Region "Constructor"
    Public Sub New(ByVal behaviorSourceType As Type, ByVal temperature? As Single)
        MyBase.New(behaviorSourceType, temperature) 'Aproximar texto de um autor

        'Contrutor vazio
    End Sub

#End Region

#Region "MenuHandlers"

    Protected Overrides ReadOnly Property MenuCaption() As String
        Get
            Return DictionaryController.Instance.GetDictionaryValue("Reescrever como...")
        End Get
    End Property

    Protected Overrides Function Clone() As DevExpress.Utils.Behaviors.Behavior
        Return New AuthoredStyleBehavior(BehaviorSourceType, Properties.Temperature)
    End Function

    Protected Overrides Function CreateDXMenuItem() As DevExpress.Utils.Menu.DXMenuItem
        Dim DXSubMenuItem As New DevExpress.Utils.Menu.DXSubMenuItem(MenuCaption)

        ' Starts as an empty array, so a missing list still yields a submenu with no entries
        ' instead of a null array in the loop.
        Dim listaAutores() As String = New String() {}
        If AutoresReescrita <> "" Then
            listaAutores = AutoresReescrita.Split(";"c)
        End If

        ' Entries are trimmed and blank ones are dropped, so "A; ;B " gives two items, A and B.
        For Each autor In listaAutores
            If String.IsNullOrWhiteSpace(autor.Trim) Then
                Continue For
            End If
            DXSubMenuItem.Items.Add(New DevExpress.Utils.Menu.DXMenuItem(autor.Trim, Async Sub(ss, ee)
                                                                                         ' The extension is looked up and the text is read
                                                                                         ' when the item is clicked, so the request uses the
                                                                                         ' editor content of that moment.
                                                                                         Dim newTextExtension = CType(DevExpress.AIIntegration.AIExtensionsContainerDesktop.Default.GetExtension(GetType(AuthoredStyleRequest)), IAIExtension(Of AuthoredStyleRequest, TextResponse))
                                                                                         Await ExecuteRequestBehaviorBased(newTextExtension, New AuthoredStyleRequest(autor.Trim, BehaviorSource.GetText()))
                                                                                     End Sub))
        Next

        Return DXSubMenuItem
    End Function

#End Region

End Class

Public Class AuthoredStyleBehaviorSource
    Inherits RichEditTextModificationBehaviorSourceBase

    Public Sub New(ByVal source As RichEditControl)
        MyBase.New(source) 'Aproximar texto de um autor
        'Contrutor vazio
    End Sub

End Class

Public Class AuthoredStyleMemoBehaviorSource
    Inherits MemoEditChangeTextBehaviorSourceBase

    Public Sub New(ByVal source As MemoEdit)
        MyBase.New(source) 'Aproximar texto de um autor
        'Contrutor vazio
    End Sub

End Class
