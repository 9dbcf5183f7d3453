Imports Lanletia.Shared.Libraries.Models
Imports Lanletia.Shared.Libraries.TwoFactorAuthentication.Services

''' <summary>Sign-in jobs of part 003, through the SQL Server stand-in (rows written by each test).</summary>
Public Class SignInTests

    <Fact>
    Public Sub SetLogin_LogsInWithThePasswordAndRefusesAWrongOne()
        ' NovoUtilizador returns the new user id, which is compared below with UserId after the
        ' login.
        Dim id = NovoUtilizador("t_login", "Segredo#1")

        Dim errado = Perfil()
        ' The password check is case-sensitive. A lowercase first letter is refused with the
        ' generic message, and the profile stays unauthenticated.
        Assert.Contains("Nome de utilizador ou palavra-passe inválidos.", errado.SetLogin("t_login", "segredo#1").GetErrorsAsString())
        Assert.False(errado.IsAuthenticated)

        ' Each attempt uses a fresh profile, so no state from the failed attempt carries over.
        Dim certo = Perfil()
        Assert.False(certo.SetLogin("t_login", "Segredo#1").HasErrors())
        Assert.True(certo.IsAuthenticated)
        Assert.Equal(id, certo.UserId)
    End Sub

    <Fact>
    Public Sub FailedLogins_AtMaxFailedLogin_NotifiesTheDpo_AndALoginResetsThem()
        NovoUtilizador("t_falhas", "Segredo#2")
        ' With the limit at 2, the first failure must not notify the DPO and the second must send
        ' exactly one notice.
        Configura("Auth", "MaxFailedLogin", "2")
        ' The DPO setting holds responsibility 901, whose linked employee 901 is the one that
        ' receives the notice.
        Configura("GDPR", "DPO", "901")
        Executa("delete from RespColab where RespID=901; delete from Colab where Id=901; insert into Colab (Id, Nome, Email, Activo) values (901, 'DPO', 'dpo@lanletia.test', 1); insert into RespColab (RespID, ColabID) values (901, 901)")
        ' The template puts the login name in §Username§, which is checked in the newest WNotif
        ' below.
        Template("ProfileNotification", 8901, "Logins falhados: §Username§")
        Dim antes = CInt(Executa("select count(1) from WNotifDest where Email='dpo@lanletia.test'"))

        Perfil().SetLogin("t_falhas", "x")
        ' After one failure the DPO mail count has not changed.
        Assert.Equal(antes, CInt(Executa("select count(1) from WNotifDest where Email='dpo@lanletia.test'")))
        Perfil().SetLogin("t_falhas", "y")

        ' FailedLogins is 2 after two wrong passwords, and the correct login after it sets the
        ' count back to 0.
        Assert.Equal(2, CInt(Executa("select FailedLogins from Utilizadores where [Login]='t_falhas'")))
        Assert.Equal(antes + 1, CInt(Executa("select count(1) from WNotifDest where Email='dpo@lanletia.test'")))
        Assert.Contains("t_falhas", CStr(Executa("select top 1 Mensagem from WNotif order by ID desc")))
        Assert.True(Perfil().SetLogin("t_falhas", "Segredo#2").HasNoErrors)
        Assert.Equal(0, CInt(Executa("select FailedLogins from Utilizadores where [Login]='t_falhas'")))
    End Sub

    <Fact>
    Public Sub IntegrityCheck_AUserRowChangedOutsideTheProgramIsRefused()
        Dim id = NovoUtilizador("t_integridade", "Segredo#3")
        ' The same profile is kept because its integrity check is run again after the row is
        ' changed.
        Dim perfil = Db.Perfil()
        Assert.True(perfil.SetLogin("t_integridade", "Segredo#3").HasNoErrors)
        Dim hash = CStr(Executa("select [Password] from Utilizadores where ID=@p0", id))
        ' Integridade builds the check input from the stored hash, and that input passes while the
        ' row is unchanged.
        Assert.True(perfil.ValidaLoginIntegrityCheck(Integridade(id, "t_integridade", hash, 1, id)))

        ' Writes a valid hash of a new password straight into the table. The row then differs from
        ' what the program recorded, so signing in with the new password fails and the old check
        ' input no longer matches.
        Executa("update Utilizadores set [Password]=@p0 where ID=@p1", UtilidadesPassword.HashPassword("Outra#3"), id)

        Assert.True(Db.Perfil().SetLogin("t_integridade", "Outra#3").HasErrors())
        Assert.False(perfil.ValidaLoginIntegrityCheck(Integridade(id, "t_integridade", hash, 1, id)))
    End Sub

    <Fact>
    Public Sub GodMode_OnlyBehindSpecialPass_WhichNoEmptyOrTypedInputMatches()
        ' Each of these candidate passes has to leave GodMode off.
        For Each tentativa In {"-gm:_true", "-gm:null_true", "-gm: _true", "-gm:" & ChrW(1) & "_true"}
            Assert.False(New InputArgs({tentativa}).GodMode, tentativa)
        Next
        ' Only the value of Profile.SpecialPass placed before _true turns god mode on, and that
        ' also sets NaoValidaLicenca.
        Dim args = New InputArgs({"-u:admin", "-gm:" & Authentication.Profile.SpecialPass & "_true"})
        Assert.True(args.GodMode AndAlso args.NaoValidaLicenca)

        ' A user created with an empty password still cannot sign in with an empty password.
        NovoUtilizador("t_semPassword", "")
        Assert.True(Perfil().SetLogin("t_semPassword", "").HasErrors())
    End Sub

    <Fact>
    Public Sub TwoFactor_CodeSentAndValidated_MachineTrustedFor30Days()
        ' With doisFatores on, correct credentials only get the profile halfway: the code step is
        ' still required.
        Dim id = NovoUtilizador("t_2fa", "Segredo#4", "t_2fa@lanletia.test", doisFatores:=True)
        Template("TwoFactorAuthentication", 8902, "Código: §Codigo§.")
        Dim perfil = Db.Perfil()
        perfil.SetLogin("t_2fa", "Segredo#4")
        Assert.True(perfil.IsCredentialsAuthenticated AndAlso perfil.RequiresTwoFactorAuthentication AndAlso Not perfil.IsAuthenticated)

        ' The code goes out through the TwoFactorAuthentication template and is read back from the
        ' queued WNotif as the first run of six digits.
        Assert.True(perfil.NotifyTwoFactorAuthentication())
        Dim mensagem = CStr(Executa("select top 1 w.Mensagem from WNotif w join WNotifDest d on d.NotifID=w.ID where d.Email='t_2fa@lanletia.test' order by w.ID desc"))
        Dim codigo = Text.RegularExpressions.Regex.Match(mensagem, "\d{6}").Value
        ' The wrong code is picked so that it differs from the real one even when the real one is
        ' 000000.
        Assert.False(perfil.ValidateTwoFactorAuthenticationCode(If(codigo = "000000", "000001", "000000")))
        Assert.True(perfil.ValidateTwoFactorAuthenticationCode(codigo))
        Assert.True(perfil.IsAuthenticated)

        ' Trusting the machine stores an entry named after Environment.MachineName. The range of
        ' 29.9 to 30.1 days allows for the time between the save and the check.
        perfil.SetMachineAsTrustWorthy()
        Dim maquina = TrustworthyMachinesService.GetTrustworthyMachines(Conexao, id, New TrustworthyMachinesService.Filter).Single()
        Assert.Equal(Environment.MachineName, maquina.Maquina)
        Assert.InRange((maquina.DataValidade - Now).TotalDays, 29.9, 30.1)
        ' A new profile on the same machine skips the code step and is authenticated by the
        ' password alone.
        Dim seguinte = Db.Perfil()
        seguinte.SetLogin("t_2fa", "Segredo#4")
        Assert.True(seguinte.IsAuthenticated)
        ' Deleted once; deleting it again matches no row, which is still a success.
        Assert.True(TrustworthyMachinesService.DeleteTrustworthyMachine(Conexao, id, maquina).HasNoErrors)
        Assert.True(TrustworthyMachinesService.DeleteTrustworthyMachine(Conexao, id, maquina).HasNoErrors)
        Assert.Empty(TrustworthyMachinesService.GetTrustworthyMachines(Conexao, id, New TrustworthyMachinesService.Filter))
    End Sub

    <Fact>
    Public Sub AuthenticationController_InitializeKeepsTheProfileAndReadsItsSettings()
        ' Initialize reads both settings, here set to 1, into UsaNovoEcraLogin and
        ' UsaSistemaLayoutsEcra.
        Configura("Auth", "EcraLogin", "1")
        Configura("Global", "SistemaLayoutsEcra", "1")
        Dim perfil = Db.Perfil()
        AuthenticationController.Initialize(perfil)
        Assert.Same(perfil, AuthenticationController.Instance.Profile)
        Assert.True(AuthenticationController.Instance.UsaNovoEcraLogin)
        Assert.True(AuthenticationController.Instance.UsaSistemaLayoutsEcra)
    End Sub

    <Fact>
    Public Sub UtilidadesPassword_HashVerifiesOnlyItsPassword()
        Dim hash = UtilidadesPassword.HashPassword("Segredo#5")
        ' The hash is in encoded Argon2id form with its own salt. Hashing the same password twice
        ' therefore gives different strings, and each one still verifies.
        Assert.StartsWith("$argon2id$", hash)
        Assert.NotEqual(hash, UtilidadesPassword.HashPassword("Segredo#5"))
        Assert.True(UtilidadesPassword.VerificarPassword(hash, "Segredo#5"))
        Assert.False(UtilidadesPassword.VerificarPassword(hash, "Segredo#6"))
    End Sub

    <Fact>
    Public Sub CredentialManager_LogsInToEveryDatabaseOfTheTable()
        NovoUtilizador("t_credenciais", "Segredo#7")
        ' The Databases table is emptied and given one row whose server joins the local host with
        ' the test Porta and turns encryption off. The manager signs in to each row with the given
        ' login.
        Executa("delete from Databases; insert into Databases (Name, [Server], BD, username, [password]) values ('Principal', '127.0.0.1,' + @p0 + ';Encrypt=False', 'Lanletia', 'sa', 'sa')", Porta)
        ' Single holds because the table has exactly the one row written above.
        Dim credencial = New CredentialManager(Conexao, "t_credenciais", "Segredo#7").Credentials.Single()
        Assert.Equal("Principal", credencial.Name)
        Assert.True(credencial.Profile.IsAuthenticated)
    End Sub

    <Fact>
    Public Sub Users_LookupsReadTheirTables()
        Dim id = NovoUtilizador("t_users", "Segredo#8")
        ' DigitalLab_Units is replaced by one unit, which GetUnits has to return with its id as a
        ' string.
        Executa("delete from DigitalLab_Units; insert into DigitalLab_Units (Id, Name) values (901, 'Unidade 1')")
        ' Filtering by login returns the stored hash, and that hash verifies against the password
        ' used when the user was created.
        Dim utilizador = Users.GetUtilizadorPassword(Conexao, New Users.UtilizadorPassword.Filter With {.Login = "t_users"})
        Assert.Equal(id, utilizador.ID)
        Assert.True(UtilidadesPassword.VerificarPassword(utilizador.PasswordEncriptada, "Segredo#8"))
        Assert.Contains(Users.GetUnits(Conexao, New Users.Unit.Filter), Function(u) u.ID = "901" AndAlso u.Name = "Unidade 1")
    End Sub

    <Fact>
    Public Sub ProfileDatabase_ListsOnlyReachableDatabasesWithTheirApplication()
        ' The Empresa row supplies the trade name and version that ProfileDatabase reports.
        Executa("delete from Empresa; insert into Empresa (EmpresaID, NomeComercial, Versao) values (1, 'Lanletia', '2024.1')")
        Configura("Global", "AppKey", "4")
        Configura("Global", "EscondeCamposLogin", "1")
        ' The second entry points at port 1, where the connection test is expected to fail, so
        ' Single keeps only the first entry.
        Dim bases As New LoginDatabases From {New Authentication.GalveTor.ProfileDatabase(IProfile.enumApplicationType.GalveTor, "Lanletia", Conexao),
                                              New Authentication.GalveTor.ProfileDatabase("Fora", "Data Source=127.0.0.1,1;Initial Catalog=X;User ID=sa;Password=sa;Encrypt=False")}
        Dim lanletia = bases.Single(Function(b) b.TestedConnection)
        Assert.Equal(IProfile.enumApplicationType.GalveTor, lanletia.ApplicationType)
        ' NomeCliente puts a fixed label in front of the trade name from Empresa.
        Assert.Equal("GalveTor® Powered by Lanletia® - Lanletia", lanletia.NomeCliente)
        Assert.Equal("2024.1", lanletia.Versao)
        Assert.True(lanletia.EscondeCamposLogin)
        ' NrTentativas is expected to be 3, and this test writes no value for it.
        Assert.Equal(3, lanletia.NrTentativas)
    End Sub

    <Fact>
    Public Sub InputArgs_ReadsTheCommandLine()
        ' Each argument is a key and value joined by a colon. From -menu only whole numbers are
        ' kept, so x is dropped and spaces are ignored. The value n turns navigation off, s turns
        ' the new login on, and search stays active.
        Dim args = New InputArgs({"-u:ana", "-p:pw", "-d:Lanletia", "-menu:1, 2,x", "-nav:n", "-UsaNovoLogin:s"})
        Assert.Equal({"ana", "pw", "Lanletia"}, {args.UserName, args.Password, args.Database})
        Assert.Equal({1, 2}, args.Menu)
        Assert.False(args.IsNavigationActive)
        Assert.True(args.UsaNovoLogin AndAlso args.IsSearchActive)
        ' The -t token is kept in Password behind a fixed prefix.
        Assert.Equal("[TOKENLOGON]abc", New InputArgs({"-t:abc"}).Password)
        ' Without dashes, the arguments are taken by position as user, password and database.
        Dim simples = New InputArgs({"rui", "segredo", "Lanletia"})
        Assert.Equal({"rui", "segredo", "Lanletia"}, {simples.UserName, simples.Password, simples.Database})
    End Sub

    <Fact>
    Public Sub ActiveDirectory_SignInSyncsTheUserAndItsGroups()
        ' LANLETIA_DIRECTORY points the directory lookup at this file. Each tab-separated line
        ' holds domain, login, password, name, email and comma-separated groups.
        Dim ficheiro = IO.Path.GetTempFileName()
        IO.File.WriteAllText(ficheiro, "lanletia.test" & vbTab & "t_ad" & vbTab & "Ad#Segredo" & vbTab & "Ana Directory" & vbTab & "ana@lanletia.test" & vbTab & "Laboratorio,Outros" & vbLf &
                                       "lanletia.test" & vbTab & "t_ad_novo" & vbTab & "Ad#Novo" & vbTab & "Rui Directory" & vbTab & "rui@lanletia.test" & vbTab & "Outros" & vbLf)
        Environment.SetEnvironmentVariable("LANLETIA_DIRECTORY", ficheiro)
        ' The user is created with modo 3 and an empty password, so only the password held in the
        ' directory file can let it in.
        Dim id = NovoUtilizador("t_ad", "", modo:=3)
        Configura("Global", "AUTHURL", "lanletia.test")
        ' Group 901 is linked to directory group LABORATORIO in upper case, while the file lists
        ' it in mixed case, so the match has to ignore case.
        Executa("delete from UtilizadoresLn where UtilizadorID=@p0; delete from GruposUt where GrupoUtId=901; insert into GruposUt (GrupoUtId, ADGroup) values (901, 'LABORATORIO')", id)

        ' A password that differs from the one in the directory file is refused.
        Assert.True(Db.Perfil().SetLogin("t_ad", "Errada").HasErrors())
        Dim perfil = Db.Perfil()
        Assert.True(perfil.SetLogin("t_ad", "Ad#Segredo").HasNoErrors)
        Assert.True(perfil.IsAuthenticated)
        Assert.Equal("Ana Directory", perfil.Name)
        ' Signing in copies the directory name onto the profile and links the user to group 901 in
        ' UtilizadoresLn.
        Assert.Equal(901, CInt(Executa("select GrupoUtID from UtilizadoresLn where UtilizadorID=@p0", id)))

        ' A directory user with no user row yet gets one at the first sign-in, and that sign-in succeeds.
        Executa("delete from Utilizadores where [Login]='t_ad_novo'")
        Configura("Global", "AUTHTYPE", "2")
        Dim novo = Db.Perfil().SetLogin("t_ad_novo", "Ad#Novo")
        ' The error text is passed as the assertion message, so a failure shows why the sign-in
        ' was refused.
        Assert.True(novo.HasNoErrors, novo.GetErrorsAsString())

        ' With the login inferred, a user that the directory does not hold is not found.
        Configura("Global", "AUTHTYPE", "1")
        ' This login is in neither the file nor the table, so the message says the user was not
        ' found.
        Assert.Contains("não foi encontrado", Db.Perfil().SetLogin("t_ad_fora", "Ad#Fora").GetErrorsAsString())
        ' Removes the AUTHTYPE setting so later tests run without it.
        Executa("delete from AMS_Configuracoes_Modulo where Modulo='Global' and Chave='AUTHTYPE'")
    End Sub

End Class
