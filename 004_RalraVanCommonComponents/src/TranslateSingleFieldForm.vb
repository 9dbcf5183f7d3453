' Shows one field's translations, one row per configured language, and saves them. Inicia must run
' before the form is shown. It loads the languages and the stored translations into CurrentLog,
' adds empty rows for any missing language, and binds them to the grid. Save sends the edited
' CurrentLog back through TranslationBLL using the connection string kept by Inicia. The buttons
' close the dialog with OK or Cancel.
Imports Microsoft.Data.SqlClient
Imports Lanletia.GalveTor.Shared.Libraries

Public Class TranslateSingleFieldForm
    Inherits APopUpForm
    ''' <summary>
    ''' Set by Inicia and reused by Save, so Save depends on Inicia having run first.
    ''' </summary>
    Dim StConnection As String

    Dim DA As SqlDataAdapter = New SqlDataAdapter()
    ''' <summary>
    ''' Its Translations list is the grid's data source, so edits in the grid change it directly and
    ''' Save sends it as is.
    ''' </summary>
    Dim CurrentLog As TranslationBLL.TranslateField
    Dim Languages As List(Of TranslationBLL.Language)

    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)

        DevExpress.Skins.SkinManager.EnableFormSkins()
        DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
    End Sub


    ''' <summary>
    ''' On errors the message lists the validation errors and the form stays open. Otherwise
    ''' DialogResult OK closes the modal dialog.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim retErr As New BError
        retErr = Save()
        If retErr.HasErrors Then
            MessageController.Instance.ShowMessage(retErr.GetErrorsAsString(BError.enumErrorType.Validate), MessageController.enumIcon.Error)
            Return
        Else
            Me.DialogResult = DialogResult.OK
            Exit Sub
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub


    ''' <summary>
    ''' Always returns an empty BError. Failures inside the TranslationBLL calls are not turned into
    ''' errors here.
    ''' </summary>
    Public Function Inicia(StConnection_ As String, ID As String, ModuleName As String, Atribute As String) As BError

        Dim RetErr As New BError
        StConnection = StConnection_
        Languages = TranslationBLL.GetLanguages(StConnection)
        CurrentLog = TranslationBLL.GetTranslatedField(StConnection, ID, ModuleName, Atribute)
        ' GetTranslatedField gives an empty field (no ID) when nothing is stored yet.
        If CurrentLog Is Nothing OrElse CurrentLog.ID Is Nothing Then
            CurrentLog = New TranslationBLL.TranslateField()
            CurrentLog.Atributo = Atribute
            CurrentLog.ID = ID
            CurrentLog.Modulo = ModuleName

            ' For example, with languages PT and EN a new field gets two rows, each with empty
            ' Text.
            Languages.ForEach(Sub(t)
                                  CurrentLog.Translations.Add(New TranslationBLL.TranslatedValues() With {.LanguageCode = t.LanguageCode, .LanguageDescr = t.LanguageDescr, .Text = String.Empty})
                              End Sub)

        End If

        ' Fills gaps only when some configured language has no saved entry: each such language
        ' gets one empty entry, matched by LanguageCode.
        If Languages.Exists(Function(l) CurrentLog.Translations.Exists(Function(k) k.LanguageCode = l.LanguageCode) = False) Then
            ' For example, if only PT is stored and the languages are PT, EN and FR, then EN and
            ' FR are appended and the PT text is kept.
            For Each al As TranslationBLL.Language In Languages
                If CurrentLog.Translations.Exists(Function(k) k.LanguageCode = al.LanguageCode) = False Then
                    CurrentLog.Translations.Add(New TranslationBLL.TranslatedValues() With {.LanguageCode = al.LanguageCode, .LanguageDescr = al.LanguageDescr, .Text = String.Empty})
                End If
            Next
        End If


        ' Rows stay fixed at one per language, and only the Text column can be edited.
        dgTraducoes.AllowNew = False
        dgTraducoes.AllowDelete = False
        dgTraducoes.DataSource = CurrentLog.Translations
        MyDXGrid.MyDXGridAddGridColumn(GridViewTraducoes, "LanguageID", "Linguagem", 50, Nothing, True, Nothing, DevExpress.XtraEditors.Mask.MaskType.None)
        GridViewTraducoes.Columns("LanguageID").OptionsColumn.ReadOnly = True
        MyDXGrid.MyDXGridAddGridColumn(GridViewTraducoes, "LanguageDescr", "Linguagem", 100, Nothing, True, Nothing, DevExpress.XtraEditors.Mask.MaskType.None)
        GridViewTraducoes.Columns("LanguageDescr").OptionsColumn.ReadOnly = True
        MyDXGrid.MyDXGridAddGridColumn(GridViewTraducoes, "Text", "Tradução", 200, Nothing, True, Nothing, DevExpress.XtraEditors.Mask.MaskType.None)


        Return RetErr
    End Function
    Private Function Save() As BError
        Dim retErr As New BError()
        ' CurrentLog is Nothing only if Inicia never ran. Then nothing is saved, and the empty
        ' BError counts as success.
        If CurrentLog IsNot Nothing Then
            retErr = TranslationBLL.SetTranslateField(StConnection, CurrentLog, "", "", "", Nothing)
        End If
        Return retErr
    End Function

End Class
