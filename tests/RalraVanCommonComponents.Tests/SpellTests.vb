''' <summary>Spell check of the forms (VerificacaoOrtograficaServico) on the Hunspell dictionaries embedded in the part.</summary>
Public Class SpellTests

    ''' <summary>
    ''' Cultures passed to IsMisspelledWord so that each word is checked against the Portuguese or
    ''' the British English dictionary.
    ''' </summary>
    Private Shared ReadOnly PtPT As New Globalization.CultureInfo("pt-PT")
    Private Shared ReadOnly EnGB As New Globalization.CultureInfo("en-GB")

    <Fact>
    Public Sub SpellCheck_FlagsMisspeltWords_AndAcceptsAWordTheUserAdds()
        AuthenticationController.Initialize(Perfil())
        ' Deletes the test word from the shared table first, so a run after an earlier one still
        ' starts with the word unknown and the count below can be exactly one.
        Executa("delete from AMS_DicionarioPalavras where Palavra=@p0", "Lanletiano")
        Using form As New Form, verificador As New DevExpress.XtraSpellChecker.SpellChecker
            VerificacaoOrtograficaServico.IniciaVerificacaoOrtografica(verificador, form)
            Assert.Same(form, verificador.ParentContainer)
            ' The start call is expected to attach exactly six Hunspell dictionaries.
            Assert.Equal(6, verificador.Dictionaries.OfType(Of DevExpress.XtraSpellChecker.HunspellDictionary).Count())

            Assert.False(verificador.IsMisspelledWord("ortografia", PtPT))
            Assert.True(verificador.IsMisspelledWord("ortogrfia", PtPT))
            Assert.False(verificador.IsMisspelledWord("colour", EnGB))
            Assert.True(verificador.IsMisspelledWord("colr", EnGB))
            Assert.True(verificador.IsMisspelledWord("Lanletiano", PtPT))

            ' Added by the user: stored once in the shared table.
            verificador.AddWord("Lanletiano")
            ' The second AddWord of the same word must not add a second row.
            verificador.AddWord("Lanletiano")
            Assert.Equal(1, CInt(Executa("select count(*) from AMS_DicionarioPalavras where Palavra=@p0", "Lanletiano")))
            ' After dispose this checker holds no dictionaries, so the second checker below can
            ' only learn the word from the table.
            VerificacaoOrtograficaServico.DisposeVerificacaoOrtografica(verificador)
            Assert.Empty(verificador.Dictionaries)
        End Using

        ' A later form reads it back from the table.
        Using form As New Form, verificador As New DevExpress.XtraSpellChecker.SpellChecker
            VerificacaoOrtograficaServico.IniciaVerificacaoOrtografica(verificador, form)
            Assert.False(verificador.IsMisspelledWord("Lanletiano", PtPT))
        End Using
    End Sub

End Class
