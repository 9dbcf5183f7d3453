' A user control that pairs a rich text editor with a tree of template fields. HTML and RTF pass
' straight through to the editor. Inicia loads the fields on a background task and fills the tree
' on the UI thread, and double-clicking a node inserts its key at the caret. The two functions
' below build lookups from the NotificationAttributes collection.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms
Imports Lanletia.GalveTor.Shared.Libraries.Notifications
Imports DevExpress.XtraRichEdit.API.Native
Imports Infragistics.Win.UltraWinTree

Public Class MyTemplateEditor

    ''' <summary>
    ''' Both dictionary functions at the end of the class read this collection.
    ''' </summary>
    Dim NotificationAttributes As Collection(Of INotificationAttributes) = Nothing

    Private Const PROP_CATEGORY As String = "Lanletia"

    <Description("Código HTML do texto atual"), Category(PROP_CATEGORY)> _
    Property HTML As String
        Get
            Return editor.HtmlText
        End Get
        Set(ByVal value As String)
            editor.HtmlText = value
        End Set
    End Property

    <Description("Código RTF do texto atual"), Category(PROP_CATEGORY)> _
    Property RTF As String
        Get
            Return editor.RtfText
        End Get
        Set(ByVal value As String)
            editor.RtfText = value
        End Set
    End Property

    <Description("CodigoTemplateModulo (para substituição nos templates)"), Category(PROP_CATEGORY)> _
    Property TemplateName As String


    <Description("Objecto template"), Category(PROP_CATEGORY)> _
    Property TemplateObject As INotificationAttributes

    Private Sub Tree_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tree.DoubleClick

        ' Only the first selected node is used, and its Key is the text inserted into the
        ' document.
        If Tree.SelectedNodes.Count > 0 Then
            editor.txtEditText.Document.InsertText(editor.txtEditText.Document.CaretPosition, Tree.SelectedNodes(0).Key)
        End If
    End Sub

    Public Sub Inicia()
        Inicia(Nothing)
    End Sub
    Public Sub Inicia(ByVal assemblyNotificacao As String)
        Tree.Nodes.Clear()

        ' With no TemplateObject the fields come from the specific lookup by TemplateName;
        ' otherwise the library lookup also receives the object. In each result entry, the key
        ' becomes the node key, Value.Key becomes the shown text, and the whole pair goes into
        ' Tag.
        Dim t = New Task(Of Dictionary(Of String, KeyValuePair(Of String, Boolean)))(Function() If(TemplateObject Is Nothing, GetNotificationAttributesEspecifico(TemplateName, assemblyNotificacao), Lanletia.GalveTor.Shared.Libraries.Notifications.GetNotificationAttributes(TemplateName, TemplateObject, assemblyNotificacao)))
        t.ContinueWith(Sub(t1)
                           ' The continuation runs off the UI thread, so the tree and layout are
                           ' only touched inside Invoke.
                           Invoke(New MethodInvoker(Sub()
                                                        ' BeginUpdate and EndUpdate stop the tree repainting
                                                        ' for every added node.
                                                        Tree.BeginUpdate()
                                                        t1.Result.ToList.ForEach(Sub(atributos)
                                                                                     Tree.Nodes.Add(New UltraTreeNode With {.Key = atributos.Key, .Text = atributos.Value.Key, .Tag = atributos})
                                                                                 End Sub)
                                                        ' With no fields, the tree column is collapsed so
                                                        ' the editor takes the full width; with fields it
                                                        ' gets back the designer's widths.
                                                        If Tree.Nodes.Count = 0 Then
                                                            Layout.ColumnStyles(0).Width = 0
                                                            Layout.ColumnStyles(1).Width = 100
                                                        Else
                                                            Layout.ColumnStyles(0).Width = 15
                                                            Layout.ColumnStyles(1).Width = 85
                                                        End If
                                                        Tree.EndUpdate()
                                                    End Sub))
                       End Sub)

        ' The task is created unstarted, so nothing runs until Start; Inicia returns before the
        ' tree is filled.
        t.Start()
    End Sub

    Public Function GetNotificationAttributesTypes() As Dictionary(Of String, String)
        ' ToDictionary throws if two entries share an Identifier.
        Return NotificationAttributes.ToDictionary(Function(n As INotificationAttributes) n.Identifier, Function(n As INotificationAttributes) n.Name)
    End Function

    Public Function GetNotificationAttributes(ByVal Type As String) As Dictionary(Of String, String)


        Dim res As Dictionary(Of String, String)
        If (NotificationAttributes.Where(Function(n) n.Identifier = Type).Any) Then

            ' Reflection reads the runtime type of the first match, so the properties of its
            ' concrete class are listed.
            Dim NotAt = NotificationAttributes.Where(Function(n) n.Identifier = Type).First.GetType.GetProperties

            ' Identifier and Name are skipped. A type with those two plus a property Total gives
            ' {"§Total§": "Total"}.
            res = NotAt.Where(Function(p) Not {"Identifier", "Name"}.Contains(p.Name)).ToDictionary(Function(n As PropertyInfo) String.Format("§{0}§", n.Name), Function(n As PropertyInfo) n.Name)

        Else
            ' An unknown Type yields an empty dictionary rather than an error.
            res = New Dictionary(Of String, String)
        End If

        Return res

    End Function


End Class
