''' <summary>
''' Keeps at most one stored object per exact runtime type, in a single shared instance kept in the
''' settings context under a fixed key. SetClipboard stores a value and replaces any earlier one of
''' the same type. The other methods look up, test for or remove an entry by type, and the instance
''' is created on first access.
''' </summary>
Public Class ClipboardController

    Dim clipboard As Dictionary(Of Type, Object)

    Private Sub New()
        clipboard = New Dictionary(Of Type, Object)
    End Sub

    Public Shared Sub SetClipboard(ByVal value As Object)
        ' The key is the value's exact runtime type, so a derived-class object never matches its
        ' base type. A Nothing value throws here.
        If Instance.clipboard.ContainsKey(value.GetType) = True Then
            Instance.clipboard.Remove(value.GetType)
        End If
        Instance.clipboard.Add(value.GetType, value)

    End Sub

    Public Shared Function GetClipboard(ByVal type As Type) As Object
        If Instance.clipboard.ContainsKey(type) = True Then
            Return Instance.clipboard.Item(type)
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function HasClipboard(ByVal type As Type)
        Return Instance.clipboard.ContainsKey(type)
    End Function

    Public Shared Sub ClearClipboard(ByVal type As Type)
        Instance.clipboard.Remove(type)
    End Sub


    Private Shared Property Instance() As ClipboardController
        Get
            ' The instance is created lazily, so every static call shares one dictionary.
            If My.Settings.Context.Item("ClipboardController") Is Nothing Then
                My.Settings.Context.Add("ClipboardController", New ClipboardController)
            End If

            Return CType(My.Settings.Context.Item("ClipboardController"), ClipboardController)
        End Get

        Set(ByVal value As ClipboardController)
            My.Settings.Context.Item("ClipboardController") = value
        End Set
    End Property

End Class
