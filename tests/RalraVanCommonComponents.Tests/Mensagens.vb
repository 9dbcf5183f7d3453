' Every test starts with the part's messages as message boxes with no parent form (MessageController's default); a test that
' wants alerts on a form sets that mode itself. An exception in a window's handler is written out rather than left to Mono,
' which would end the application's message loops for every later test.
<Assembly: MensagensPorOmissao>

<AttributeUsage(AttributeTargets.Assembly)>
Friend Class MensagensPorOmissaoAttribute
    Inherits Xunit.Sdk.BeforeAfterTestAttribute
    Private Shared configurado As Boolean
    ''' <summary>Window handlers' exceptions are handled per thread, and the tests run on more than one.</summary>
    <ThreadStatic> Private Shared ligado As Boolean
    Public Overrides Sub Before(metodo As Reflection.MethodInfo)
        If Not ligado Then
            ligado = True
            AddHandler Application.ThreadException, Sub(o, e) Console.Error.WriteLine(e.Exception)
        End If
        If Not configurado Then
            configurado = True
            ' The AI service reads the rewrite authors once per process, whichever dialog asks first: the tests' authors are
            ' in place before any test runs.
            Configura("Global", "ServicoLLM_AutoresReescrita", "Camões; ;Pessoa ")
        End If
        MessageController.Initialize(String.Empty, MessageController.enumMessageMode.MessageBox, Nothing)
    End Sub
End Class
