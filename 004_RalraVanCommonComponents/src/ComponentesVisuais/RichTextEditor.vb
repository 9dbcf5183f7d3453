Namespace Global.Lanletia.QuavaTia.Controls.RichTextEditorCommon.EmbeddableEditors

    ''' <summary>
    ''' Editor of the rich-text (RTF) columns of the Infragistics grids (MyUltraGrid, myIGGrid): the grid's
    ''' embeddable text editor, under the name those grids ask for.
    ''' </summary>
    Public Class RichTextEditor
        Inherits Infragistics.Win.EmbeddableEditorBase
    End Class

End Namespace
