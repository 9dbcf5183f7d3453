' Builds and shows a DevExpress popup menu with save-layout, clear-layout and refresh items, and
' reports the chosen item through ItemClickEvent as an enumOperation value. The two Has flags
' decide which items exist. ShowMenu builds the menu on its first call through CreateMenu and
' InitializeMenu and reuses it afterwards, so the flags must be set before the first ShowMenu.
' Each item carries its operation in Tag, and the shared click handler casts it back when raising
' the event.
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu

Namespace ComponentesVisuais
Public Class MenuHelper

    Public Delegate Sub ItemClick(ByVal operation As enumOperation)

    Private menu As DXPopupMenu

    Public Event ItemClickEvent As ItemClick

    Public Enum enumOperation
        SaveLayout = 1
        ClearLayout = 2
        Refresh = 3
    End Enum

    Public Property HasRefreshOption As Boolean = False
    Public Property HasLayoutManagerOption As Boolean = False

    Public Sub ShowMenu(ByVal control As Windows.Forms.Control)
        ' The menu is built once per instance, so changing a flag later does not alter an existing
        ' menu.
        If menu Is Nothing Then
            menu = CreateMenu()
        End If

        ' MousePosition is in screen coordinates, so it is converted to the control's client space
        ' before the menu is shown.
        DevExpress.Utils.Menu.MenuManagerHelper.StandardEx.ShowPopupMenu(menu, control, control.PointToClient(System.Windows.Forms.Control.MousePosition))
    End Sub

    Private Function CreateMenu() As DXPopupMenu
        Dim result As DevExpress.Utils.Menu.DXPopupMenu = New DXPopupMenu(Nothing)
        InitializeMenu(result)

        Return result
    End Function

    ''' <summary>
    ''' Each call appends items, so running it twice on the same menu adds every item twice.
    ''' </summary>
    Public Sub InitializeMenu(ByVal menu As DXPopupMenu)

        Dim LayoutAdded As Boolean = False

        If HasLayoutManagerOption Then
            LayoutAdded = True

            AddItemToGroup(menu, enumOperation.SaveLayout, False, My.Resources.Errors.localMsgMenuItemGravarLayout, GetIcon("Save"))
            AddItemToGroup(menu, enumOperation.ClearLayout, False, My.Resources.Errors.localMsgMenuItemLimparLayout, GetIcon("Clear"))
        End If
        If HasRefreshOption Then
            ' Refresh starts a new group only when layout items come before it. Both flags true
            ' gives Save, Clear, a separator, then Refresh; refresh alone gives one item with no
            ' separator.
            AddItemToGroup(menu, enumOperation.Refresh, LayoutAdded, My.Resources.Errors.localMsgMenuItemReloadDataLayout, GetIcon("Refresh"))
        End If

    End Sub

    Private Sub AddItemToGroup(ByVal menu As DXPopupMenu, ByVal operation As enumOperation, ByVal beginGroup As Boolean, ByVal caption As String, ByVal image As System.Drawing.Image)
        Dim item = New DXMenuItem With {
            .Caption = DictionaryController.Instance.GetDictionaryValue(caption),
            .Tag = operation,
            .BeginGroup = beginGroup,
            .Image = image
        }

        AddHandler item.Click, Sub(ss, ee)
                                   RaiseEvent ItemClickEvent(CType(CType(ss, DXMenuItem).Tag, enumOperation))
                               End Sub

        menu.Items.Add(item)
    End Sub

    Public Shared Function GetIcon(ByVal image As String) As System.Drawing.Image
        Return DevExpress.Images.ImageResourceCache.Default.GetImageById(image, DevExpress.Utils.Design.ImageSize.Size16x16, DevExpress.Utils.Design.ImageType.Office2013)
    End Function

End Class
End Namespace
