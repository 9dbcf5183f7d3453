''' <summary>Module keys of part 003 (Configurations, ConfigurationController), through the SQL Server stand-in.</summary>
Public Class ConfigurationTests

    <Fact>
    Public Sub Keys_ReadSavedPerUserAndPerModule()
        ' Configura deletes and then inserts the row, so every run starts from the same module
        ' values.
        Configura("T6Conf", "Cor", "azul")
        Configura("T6Conf", "Tamanho", "10")
        ' Clearing the per-user rows makes the user reads below fall back to the module value,
        ' unless the test sets one.
        Executa("delete from AMS_Configuracoes_Modulo_Users where Modulo='T6Conf'")

        Assert.Equal("azul", Configurations.GetValorChave(Conexao, "T6Conf", "Cor"))
        Configurations.SetValorChave(Conexao, "T6Conf", "Cor", "verde")
        Assert.Equal("verde", Configurations.GetValorChave(Conexao, "T6Conf", "Cor"))

        Configurations.SetValorChave(Conexao, "T6Conf", "Cor", 61, "roxo")
        Assert.Equal("roxo", Configurations.GetValorChave(Conexao, "T6Conf", "Cor", 61))
        ' User 62 has no row of its own, so it gets the module value 'verde'. User 61 gets its own
        ' 'roxo'.
        Assert.Equal("verde", Configurations.GetValorChave(Conexao, "T6Conf", "Cor", 62))

        Dim valores = Configurations.GetValoresChaves(Conexao, New List(Of Configurations.ParModuloChave) From {
            New Configurations.ParModuloChave With {.Modulo = "T6Conf", .Chave = "Cor"},
            New Configurations.ParModuloChave With {.Modulo = "T6Conf", .Chave = "Tamanho"}}, 61)
        ' In the batch read for user 61, Cor comes from the user's row and Tamanho ('10') from the
        ' module row.
        Assert.Equal("roxo", valores.Single(Function(v) v.Chave = "Cor").Valor)
        Assert.Equal("10", valores.Single(Function(v) v.Chave = "Tamanho").Valor)

        Dim ds = Configurations.GetConfigurationData(Conexao)
        ' The edit is made in the DataSet and is written only by SetConfiguration.
        ds.Tables(0).Select("Modulo='T6Conf' and Chave='Tamanho'")(0)("Valor") = "12"
        Assert.True(Configurations.SetConfiguration(Conexao, 0, 61, ds).HasNoErrors)
        Assert.Equal("12", CStr(Executa("select Valor from AMS_Configuracoes_Modulo where Modulo='T6Conf' and Chave='Tamanho'")))

        Configura("TaskManager", "AptTemplateINS", "8601")
        ' The controller holds the configuration it loaded, so Reload is needed before it shows
        ' the new AptTemplateINS value as the integer 8601.
        ConfigurationController.Reload(Conexao)
        Assert.Equal(8601, ConfigurationController.Configuration.Configuration_TaskManager.AppointmentInsertTemplate)
    End Sub

    <Fact>
    Public Sub SetConfiguration_RowChangedSinceItWasRead_IsRefused()
        Configura("T6Conf", "Concorrencia", "a")
        ' The DataSet is read before the row changes behind it. Its copy of Concorrencia still
        ' says 'a' while the table says 'b'.
        Dim ds = Configurations.GetConfigurationData(Conexao)
        Executa("update AMS_Configuracoes_Modulo set Valor='b' where Modulo='T6Conf' and Chave='Concorrencia'")

        ds.Tables(0).Select("Modulo='T6Conf' and Chave='Concorrencia'")(0)("Valor") = "c"
        ' The save is refused with LogChanged, and the table keeps 'b' rather than the DataSet's
        ' 'c'.
        Assert.True(Configurations.SetConfiguration(Conexao, 0, 61, ds).HasErrors(Lanletia.GalveTor.Shared.Libraries.BError.enumErrorType.LogChanged))
        Assert.Equal("b", CStr(Executa("select Valor from AMS_Configuracoes_Modulo where Modulo='T6Conf' and Chave='Concorrencia'")))
    End Sub

End Class
