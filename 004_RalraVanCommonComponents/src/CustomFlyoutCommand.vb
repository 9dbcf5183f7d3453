' Adds a HotKey to a flyout command; MyFlyoutDialog returns the command's Result when that key is
' pressed.
Imports DevExpress.XtraBars.Docking2010.Views.WindowsUI

Public Class CustomFlyoutCommand
    Inherits FlyoutCommand

    Private _HotKey As Keys

    Public Property HotKey As Keys
        Get
            Return _HotKey
        End Get
        Set(value As Keys)
            _HotKey = value
        End Set
    End Property

End Class
