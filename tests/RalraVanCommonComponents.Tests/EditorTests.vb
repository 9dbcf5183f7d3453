Imports DevExpress.XtraEditors
Imports RalraVan.CommonComponents.ComponentesVisuais
Imports RalraVan.CommonComponents.Extensions.TextEdit

''' <summary>Field editors (ComponentesVisuais), their modes and colours, OkCancelOperation, rich text.</summary>
<Collection("i15 janelas")>
Public Class EditorTests

    ''' <summary>
    ''' The IDs map to descriptions: 2 is "Verde" and 3 is "Vermelho", the values the lookup tests
    ''' expect.
    ''' </summary>
    Private Shared Function Cores() As DataTable
        Dim t As New DataTable
        t.Columns.Add("ID", GetType(Integer))
        t.Columns.Add("Descr", GetType(String))
        t.Rows.Add(1, "Azul")
        t.Rows.Add(2, "Verde")
        t.Rows.Add(3, "Vermelho")
        Return t
    End Function

    <Fact>
    Public Sub LookUp_ShowsTheDescription_AndItsWarningStates()
        Using f As New Form, l As New MyLookUpEdit
            f.Controls.Add(l)
            f.Show()
            ' ColDescrCaption renames the Descr column in the popup.
            l.Inicia(Cores(), ColDescrCaption:="Cor")
            ' EditValue holds the ID, and the shown text is the matching Descr.
            l.EditValue = 2
            Assert.Equal("Verde", l.Text)
            Assert.Equal("Cor", l.Properties.Columns("Descr").Caption)

            Dim avisos = 0
            ' Assigning BError raises RefreshIsValidStateEvent once.
            AddHandler l.RefreshIsValidStateEvent, Sub(c) avisos += 1
            l.BError = New BError
            Assert.Equal(1, avisos)

            ' Mandatory and HasError both give a simple border in LightCoral. MandatoryOK brings
            ' back the default border and an empty colour.
            l.SetFieldWarning(BError.enumFieldWarning.Mandatory)
            Assert.Equal(DevExpress.XtraEditors.Controls.BorderStyles.Simple, l.BorderStyle)
            Assert.Equal(Color.LightCoral, l.Properties.Appearance.BorderColor)
            l.SetFieldWarning(BError.enumFieldWarning.HasError)
            Assert.Equal(Color.LightCoral, l.Properties.Appearance.BorderColor)
            l.SetFieldWarning(BError.enumFieldWarning.MandatoryOK)
            Assert.Equal(DevExpress.XtraEditors.Controls.BorderStyles.Default, l.BorderStyle)
            Assert.Equal(Color.Empty, l.Properties.Appearance.BorderColor)
        End Using
    End Sub

    <Fact>
    Public Sub SearchLookUp_SearchesInThePopup_AndTakesTheRowChosen()
        Using f As New Form, s As New MySearchlookUpEdit
            f.Controls.Add(s)
            f.Show()
            s.Inicia(Cores())
            s.ShowPopup()
            Assert.True(s.IsPopupOpen)
            ' Typing into the popup's find box filters the view. "verm" leaves only "Vermelho", so
            ' letter case is ignored.
            s.PopupWindow.Controls.Find("teFind", True)(0).Text = "verm"
            Dim v = s.Properties.View
            Assert.Equal(1, v.RowCount)
            v.FocusedRowHandle = 0
            ' Closing the popup takes the focused row of the filtered view, so the edit value is
            ' its ID, 3.
            s.ClosePopup()
            Assert.Equal(3, s.EditValue)
            Assert.Equal("Vermelho", s.Text)
            Assert.True(s.State)
            ' EmConsulta puts the editor in view mode, and State turns False.
            s.EmConsulta = True
            Assert.False(s.State)
        End Using
    End Sub

    <Fact>
    Public Sub Editors_ModesLockAndUnlock_AndTakeTheConfiguredColours()
        ' The colours are stored as ARGB integers in text. AtribuiCorPesquisa and
        ' AtribuiCorConsulta read them back below.
        Configura("Global", "CorPesquisa", Color.FromArgb(255, 250, 240, 200).ToArgb().ToString())
        Configura("Global", "CorConsulta", Color.FromArgb(255, 230, 230, 230).ToArgb().ToString())
        Using f As New Form, t As New MyTextEdit, m As New MyMemoEdit, c As New MyCheckEdit, d As New MyDateEdit, h As New MyTimeEdit
            f.Controls.AddRange({t, m, c, d, h})
            f.Show()
            ' The same EmConsulta setter is applied to all five editor types through a list of
            ' delegates.
            For Each modo In New Action(Of Boolean)() {Sub(b) t.EmConsulta = b, Sub(b) m.EmConsulta = b, Sub(b) c.EmConsulta = b, Sub(b) d.EmConsulta = b, Sub(b) h.EmConsulta = b}
                modo(True)
            Next
            Assert.True(t.Properties.ReadOnly AndAlso m.Properties.ReadOnly AndAlso c.Properties.ReadOnly AndAlso d.Properties.ReadOnly AndAlso h.Properties.ReadOnly)
            ' EmPesquisa unlocks the text editor again after EmConsulta locked it.
            t.EmPesquisa = True
            Assert.False(t.Properties.ReadOnly)
            d.EditValue = New Date(2026, 3, 4)
            Assert.Equal(New Date(2026, 3, 4), d.Value)
            ' Setting State to True also unlocks an editor.
            h.State = True
            Assert.False(h.Properties.ReadOnly)
            h.Value = New Date(1, 1, 1, 14, 30, 0)
            Assert.Equal(New Date(1, 1, 1, 14, 30, 0), h.EditValue)

            t.AtribuiCorPesquisa(Conexao, 0)
            ' The comparison uses ToArgb because Color equality also compares whether a colour is
            ' named, not only its channels.
            Assert.Equal(Color.FromArgb(255, 250, 240, 200).ToArgb(), t.BackColor.ToArgb())
            m.AtribuiCorConsulta(Conexao, 0)
            Assert.Equal(Color.FromArgb(255, 230, 230, 230).ToArgb(), m.BackColor.ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub CheckedCombo_GivesTheItemsChecked()
        Using f As New Form, c As New MyCheckedComboBoxEdit
            f.Controls.Add(c)
            f.Show()
            c.Inicia(Cores())
            ' The IDs are given comma-separated. The checked items come back with spaces, hence
            ' the Trim.
            c.SetEditValue("1,3")
            Assert.Equal({"1", "3"}, c.GetFilteredItemsList().Select(Function(x) x.Trim()))
            c.MyClearCheckedItems()
            Assert.Empty(c.GetFilteredItemsList())
        End Using
    End Sub

    <Fact>
    Public Sub OkCancel_SaveClosesOrStaysByMode_AndCancelClearsInSearch()
        Using f As New Form, o As New OkCancelOperation
            f.Controls.Add(o)
            f.Show()
            Dim gravou = 0, cancelou = 0
            AddHandler o.SaveEvent, Sub(s, e) gravou += 1
            AddHandler o.CancelEvent, Sub(s, e) cancelou += 1

            ' With ConfirmOnCancel off, Cancel raises its event without asking first.
            o.ConfirmOnCancel = False
            o.Mode = BUtils.enumMode.Search
            Assert.True(o.ButtonSave.Visible)
            o.ButtonSave.PerformClick()
            o.ButtonCancel.PerformClick()
            ' In Search mode, Save and Cancel each raise their event once and leave the form's
            ' DialogResult at None.
            Assert.Equal(DialogResult.None, f.DialogResult)
            Assert.Equal((1, 1), (gravou, cancelou))

            o.Mode = BUtils.enumMode.View
            Assert.False(o.ButtonSave.Visible)

            o.Mode = BUtils.enumMode.Edit
            Assert.True(o.ButtonSave.Visible)
            o.ButtonSave.PerformClick()
            ' In Edit mode, Save also sets the form's DialogResult to OK.
            Assert.Equal(DialogResult.OK, f.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub RichText_TextRtfAndHtmlInAndOut()
        Using f As New Form, r As New MyRichTextEditor
            f.Controls.Add(r)
            f.Show()
            r.Text = "Olá mundo"
            Assert.Equal("Olá mundo", r.Text.Trim())
            Dim rtf = r.RtfText
            Assert.StartsWith("{\rtf", rtf)
            r.HtmlText = "<p>Linha <b>forte</b></p>"
            Assert.Equal("Linha forte", r.Text.Trim())
            Assert.Contains("forte", r.HtmlText)
            ' The RTF captured before the HTML was set brings back the first text, so RTF works
            ' both ways.
            r.RtfText = rtf
            Assert.Equal("Olá mundo", r.Text.Trim())
            r.ReadOnly = True
            Assert.True(r.ReadOnly)
        End Using
    End Sub

    <Fact>
    Public Sub EditorTexto_GivesBackTheTextInEachForm()
        Using dlg As New EditorTexto("<p>Nota <i>importante</i></p>", EditorTexto.TipoInput.Html, True, True)
            dlg.Show()
            ' Descricao gives plain text with the HTML tags removed. DescricaoRtf and
            ' DescricaoHtml give the other two forms.
            Assert.Equal("Nota importante", dlg.Descricao.Trim())
            Assert.StartsWith("{\rtf", dlg.DescricaoRtf)
            Assert.Contains("importante", dlg.DescricaoHtml)
        End Using
    End Sub

End Class
