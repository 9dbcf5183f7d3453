Imports System.ComponentModel
''' <summary>
''' Empty UltraGrid subclass; the designer only creates the components container.
''' </summary>
Friend Class UserControl1
    Inherits Infragistics.Win.UltraWinGrid.UltraGrid

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
