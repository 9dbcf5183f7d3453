''' <summary>
''' Answers the modal dialogs (message boxes, flyouts, sign-in pages) that a job opens, as a user would: a timer of the
''' dialog's own message loop hands each new modal form to the given answer, which may type into it and returns the
''' button pressed. The texts each dialog showed are kept.
''' </summary>
Module Dialogos

    Public Function Responde(acao As Action, resposta As Func(Of Form, DialogResult)) As List(Of String)
        Dim textos As New List(Of String)
        Dim respondidas As New HashSet(Of Form)
        ' Windows already open (another test's, left behind) are not this action's.
        Dim antes As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
        Using relogio As New Timer With {.Interval = 50}
            AddHandler relogio.Tick,
                Sub()
                    respondidas.RemoveWhere(Function(f) f.IsDisposed OrElse Not f.Visible)
                    For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                        If f.Modal AndAlso f.Visible AndAlso Not antes.Contains(f) AndAlso respondidas.Add(f) Then
                            textos.Add(f.Text & ": " & String.Join(" ", TextosDe(f)))
                            f.DialogResult = resposta(f)
                        End If
                    Next
                End Sub
            relogio.Start()
            acao()
        End Using
        Return textos
    End Function

    Public Function Responde(acao As Action, resposta As DialogResult) As List(Of String)
        Return Responde(acao, Function(f) resposta)
    End Function

    Private Function TextosDe(c As Control) As IEnumerable(Of String)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(filho) If(TypeOf filho Is ButtonBase OrElse filho.Text = "", TextosDe(filho), {filho.Text}.Concat(TextosDe(filho))))
    End Function

    ''' <summary>The controls inside the control, at every depth.</summary>
    Public Function Todos(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(filho) {filho}.Concat(Todos(filho)))
    End Function

    ''' <summary>The control of that name inside the form or control.</summary>
    Public Function Campo(Of T As Control)(dono As Control, nome As String) As T
        Return CType(dono.Controls.Find(nome, True).Single(), T)
    End Function

End Module
