' Grid that can switch a column between a rich-text editor and no assigned editor.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Lanletia.QuavaTia.Controls
Imports Infragistics.Win.UltraWinGrid

Namespace ComponentesVisuais
Public Class MyUltraGrid
  Inherits Infragistics.Win.UltraWinGrid.UltraGrid

  ''' <summary>
  ''' Each activation assigns a new editor instance, and deactivation clears the column's editor.
  ''' </summary>
  Public Sub MyAtivaRTFColuna(richTextColumn As Infragistics.Win.UltraWinGrid.UltraGridColumn, Optional Activa As Boolean = True)
    If Activa Then
      richTextColumn.Editor = New Lanletia.QuavaTia.Controls.RichTextEditorCommon.EmbeddableEditors.RichTextEditor
    Else
      richTextColumn.Editor = Nothing
    End If
  End Sub
End Class
End Namespace
