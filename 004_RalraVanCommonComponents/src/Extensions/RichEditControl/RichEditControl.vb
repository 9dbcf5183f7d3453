' Gives a RichEditControl one fixed setup: spell-checker suggestions in autocorrect, both rulers
' hidden with their markers off, inches as the unit and the Simple view.
Imports DevExpress.Office
Imports DevExpress.XtraRichEdit

Namespace Extensions.RichEditControl
    Public Module RichEditControl

        Public Sub AtivarRichEditControl(edit As DevExpress.XtraRichEdit.RichEditControl)
            edit.Options.AutoCorrect.UseSpellCheckerSuggestions = True

            ' Markers are switched off as well as hidden, so they stay off if ruler visibility is
            ' later turned back on.
            edit.Options.HorizontalRuler.ShowLeftIndent = False
            edit.Options.HorizontalRuler.ShowRightIndent = False
            edit.Options.HorizontalRuler.ShowTabs = False

            edit.Options.HorizontalRuler.Visibility = RichEditRulerVisibility.Hidden
            edit.Options.VerticalRuler.Visibility = RichEditRulerVisibility.Hidden

            edit.Unit = DocumentUnit.Inch
            edit.ActiveViewType = RichEditViewType.Simple
        End Sub

    End Module
End Namespace
