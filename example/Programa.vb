''' <summary>
''' The host's part, in its order: the databases of db.config, sign-in through frmLogin with the command line (-u:, -p:, -d:),
''' the initialisations that follow a sign-in, then the list of part 004's dialogs and controls. "--open &lt;name&gt;" opens one
''' of them at once.
''' </summary>
Module Programa

    Sub Main(args As String())
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        ' An error raised in a dialog (its Load or handlers) reaches Application.ThreadException, shown as Lista.Abre shows it.
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)

        Dim abrir As String = Nothing
        Dim argumentos As New List(Of String)(args)
        Dim i = argumentos.IndexOf("--open")
        If i >= 0 AndAlso i + 1 < argumentos.Count Then
            abrir = argumentos(i + 1)
            argumentos.RemoveRange(i, 2)
        End If

        ' Each connection string of db.config (current folder) is one database of the sign-in list; only those that answer are shown.
        Dim bases As New LoginDatabases
        For Each nome In XDocument.Load(Path.Combine(Environment.CurrentDirectory, "db.config")).Root.Element("connectionStrings").Elements("add").Select(Function(a) CStr(a.Attribute("name")))
            bases.Add(New GalveTor.ProfileDatabase(nome, BUtils.GetConnString(nome)))
        Next

        Dim profile As IProfile
        Dim conexao As String
        Dim lingua As String
        Using login As New frmLogin(IProfile.enumApplicationID.GalveTor, bases, argumentos.ToArray())
            If login.ShowDialog() <> DialogResult.OK Then Return
            profile = login.LoginController.Profile
            conexao = login.LoginController.SelectedDatabase.ConnectionString
            lingua = login.LoginController.SelectedLanguage
        End Using

        ' The session runs in the language chosen at sign-in (an IETF tag such as "pt-PT" or "en-US"), on every thread.
        Dim cultura As New Globalization.CultureInfo(lingua)
        Threading.Thread.CurrentThread.CurrentCulture = cultura
        Threading.Thread.CurrentThread.CurrentUICulture = cultura
        Globalization.CultureInfo.DefaultThreadCurrentCulture = cultura
        Globalization.CultureInfo.DefaultThreadCurrentUICulture = cultura

        AuthenticationController.Initialize(profile)
        ConfigurationController.Initialize(conexao)
        DictionaryController.Initialize(conexao, profile.UserId, profile.UnitId, profile.EntID, lingua)
        InteligenciaArtificialServico.Inicia()
        ' Without Azure.RegiaoVozParaTexto/ChaveVozParaTexto the service stays unconfigured (AzureServices.Configurado).
        AzureServices.Initialize(conexao, lingua)

        Dim lista As New Lista(conexao, profile, lingua)
        MessageController.Initialize(String.Empty, MessageController.enumMessageMode.MessageBox, lista)
        If abrir IsNot Nothing Then AddHandler lista.Shown, Sub() lista.Abre(abrir)
        AddHandler Application.ThreadException, Sub(s, e) lista.MostraErro(If(Form.ActiveForm, lista).Text, e.Exception)
        Application.Run(lista)
    End Sub

End Module
