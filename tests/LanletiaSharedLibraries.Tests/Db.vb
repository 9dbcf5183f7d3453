''' <summary>
''' The SQL Server stand-in the tests run against, and the rows each test writes for itself.
''' </summary>
Module Db

    Public ReadOnly Porta As String = If(Environment.GetEnvironmentVariable("SQLSTUB_PORT"), "14330")
    Public ReadOnly Conexao As String = "Data Source=127.0.0.1," & Porta & ";Initial Catalog=Lanletia;User ID=sa;Password=sa;Encrypt=False;TrustServerCertificate=True;Persist Security Info=True"

    Public Function Executa(sql As String, ParamArray valores() As Object) As Object
        Using cn As New SqlConnection(Conexao), cmd As New SqlCommand(sql, cn)
            For i = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(valores(i), DBNull.Value))
            Next
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Sub Configura(modulo As String, chave As String, valor As String)
        Executa("delete from AMS_Configuracoes_Modulo where Modulo=@p0 and Chave=@p1; insert into AMS_Configuracoes_Modulo (Modulo, Chave, Valor) values (@p0, @p1, @p2)", modulo, chave, valor)
    End Sub

    ''' <summary>db.config in the current folder, naming the stand-in's connection string, for the jobs that read it through BUtils.GetConnString.</summary>
    Public Sub DbConfig(nome As String)
        IO.File.WriteAllText(IO.Path.Combine(Environment.CurrentDirectory, "db.config"),
            New XElement("configuration", New XElement("connectionStrings", New XElement("add", New XAttribute("name", nome), New XAttribute("connectionString", Conexao)))).ToString())
    End Sub

    ''' <summary>MD5 (hex) of the row, as Utilizadores.IntegrityCheck holds it.</summary>
    Public Function Integridade(id As Integer, login As String, password As String, entId As Integer, colabId As Integer) As String
        Using md5 = Security.Cryptography.MD5.Create()
            Return BitConverter.ToString(md5.ComputeHash(Text.Encoding.ASCII.GetBytes($"{id}{login}{password}{entId}{colabId}"))).Replace("-", "")
        End Using
    End Function

    ''' <summary>A user (database authentication) with the password stored as an Argon2id hash; returns its id.</summary>
    Public Function NovoUtilizador(login As String, password As String, Optional email As String = Nothing, Optional doisFatores As Boolean = False, Optional modo As Integer = 2) As Integer
        Dim id = CInt(Executa("select isnull(max(ID), 0) + 1 from Utilizadores"))
        Dim hash = If(password = "", "", UtilidadesPassword.HashPassword(password))
        Executa("delete from Utilizador2FAMaq where UserID in (select ID from Utilizadores where [Login]=@p0); delete from Utilizadores where [Login]=@p0", login)
        Executa("insert into Utilizadores (ID, [Login], [Password], Nome, Activo, EntID, ColabID, AuthenticationMode, Email, Autenticacao2Fatores, UpdPass, FailedLogins, IntegrityCheck) values (@p0, @p1, @p2, @p1, 1, 1, @p0, @p3, @p4, @p5, 1, 0, @p6)",
                id, login, hash, modo, email, doisFatores, Integridade(id, login, hash, 1, id))
        Return id
    End Function

    Public Function Perfil() As Authentication.GalveTor.Profile
        Return New Authentication.GalveTor.Profile(New Authentication.GalveTor.ProfileDatabase("Lanletia", Conexao))
    End Function

    ''' <summary>An active template of the type, the default mail account and the company language the notifications need.</summary>
    Public Sub Template(tipo As String, id As Integer, texto As String)
        Executa("delete from WNotifTemplates where Id=@p0; insert into WNotifTemplates (Id, [Description], Template, Active, [Default], Subject, [Type], Tipo) values (@p0, @p1, @p2, 1, 1, @p1, @p1, 1)", id, tipo, texto)
        Executa("if not exists (select 1 from WNotifAccount where ID=1) insert into WNotifAccount (ID, Descr, SMTPFrom, SMTPHost, SMTPPort, SMTPUserName, SMTPPassword, IsDefault) values (1, 'Geral', 'lanletia@localhost', '127.0.0.1', 25, 'lanletia', '', 1)")
    End Sub

End Module
