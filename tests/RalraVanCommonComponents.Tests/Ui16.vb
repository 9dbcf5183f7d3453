Imports System.Reflection

''' <summary>Reaches the designer-made (Friend) controls of part 004's forms, as their own code does.</summary>
Module Ui16

    Public Function Membro16(dono As Object, nome As String) As Object
        Dim tipo = dono.GetType()
        Do While tipo IsNot Nothing
            Dim p = tipo.GetProperty(nome, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return p.GetValue(dono)
            Dim f = tipo.GetField(nome, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return f.GetValue(dono)
            tipo = tipo.BaseType
        Loop
        Throw New MissingMemberException(dono.GetType().Name, nome)
    End Function

    ''' <summary>Shows the form; an exception its window handlers raise (which would close it) fails the test.</summary>
    Public Sub Mostra16(form As Form)
        Dim falha As Exception = Nothing
        Dim registo As Threading.ThreadExceptionEventHandler = Sub(o, e) If falha Is Nothing Then falha = e.Exception
        AddHandler Application.ThreadException, registo
        Try
            form.Show()
        Finally
            RemoveHandler Application.ThreadException, registo
        End Try
        If falha IsNot Nothing Then Throw New Exception("Show", falha)
    End Sub

    ''' <summary>Runs a Private/Friend method (a button's Click handler) of the form.</summary>
    Public Function Chama16(dono As Object, nome As String, ParamArray args() As Object) As Object
        Dim tipo = dono.GetType()
        Do While tipo IsNot Nothing
            Dim m = tipo.GetMethod(nome, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If m IsNot Nothing Then Return m.Invoke(dono, args)
            tipo = tipo.BaseType
        Loop
        Throw New MissingMethodException(dono.GetType().Name, nome)
    End Function

    ''' <summary>Runs the action and answers each modal form it opens (message boxes, dialogs) with the given answer; returns the message boxes' texts.
    ''' An answer that fails closes its window and fails the test once the action is over.</summary>
    Public Function Respondendo16(acao As Action, Optional resposta As Action(Of Form) = Nothing) As List(Of String)
        Dim textos As New List(Of String)
        Dim falha As Exception = Nothing
        Dim abertas = Application.OpenForms.Cast(Of Form).ToList()
        Using relogio As New Timer With {.Interval = 50}
            AddHandler relogio.Tick, Sub()
                                         For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible AndAlso x.Modal AndAlso Not abertas.Contains(x)).ToList()
                                             abertas.Add(f)
                                             If TypeOf f Is DevExpress.XtraEditors.XtraMessageBoxForm Then textos.Add(String.Join(" ", f.Controls.OfType(Of Label).Select(Function(l) l.Text)))
                                             Try
                                                 If resposta IsNot Nothing Then resposta(f) Else f.DialogResult = DialogResult.OK
                                             Catch ex As Exception
                                                 If falha Is Nothing Then falha = ex
                                                 f.DialogResult = DialogResult.Cancel
                                             End Try
                                         Next
                                     End Sub
            relogio.Start()
            acao()
        End Using
        If falha IsNot Nothing Then Throw New Exception(falha.Message, falha)
        Return textos
    End Function

End Module
