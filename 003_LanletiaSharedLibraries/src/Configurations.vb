' Reads and writes configuration values kept as Modulo/Chave/Valor rows in
' AMS_Configuracoes_Modulo, with per-user overrides in AMS_Configuracoes_Modulo_Users.
' GetConfiguration loads the table once through GetConfigurationData and maps each key into a
' typed Configuration object and its nested sections. It does this through GetValorChave and
' GetValorChaveByModulo, which fall back to GetDefaultValue for missing rows and record the
' current filter in LastGetKey for error messages. Connection-string overloads open a connection
' and transaction, delegate to the transaction overloads, and commit or roll back according to the
' returned BError. GetApplication separately derives application identity from the Empresa table.
Imports Lanletia.Shared.Libraries.UncertaintyDecisionRules.Services
Imports System.Text
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries.UncertaintyDecisionRules.Services.UncertaintyDecisionRulesService
Imports Microsoft.Data.SqlClient
Imports System.IO


''' <summary>
''' Exposes only Shared members and nested data types, so no state is kept between calls apart from
''' the thread-static LastGetKey; each call receives either a connection string or an open
''' SqlTransaction.
''' </summary>
Public Class Configurations

    ''' <summary>
    ''' Names both the database table and the DataTable inside returned and received DataSets.
    ''' Several SQL strings below spell the table name out literally, so changing this constant
    ''' alone does not redirect every query.
    ''' </summary>
    Private Const NomeTabela As String = "AMS_Configuracoes_Modulo"

    ''' <summary>
    ''' Filter text of the most recent key lookup on the current thread. GetConfiguration puts it
    ''' in its error message to name the key that was being read.
    ''' </summary>
    <ThreadStatic> Private Shared LastGetKey As String

    ''' <param name="configuracoes">Dataset de configurações</param>
    ''' <remarks>Para existir correcta actualização de configurações, é necessário respeitar o factor de concorrência do datarow na tabela 'AMS_Configuracoes_Modulo'</remarks>
    Public Shared Function SetConfiguration(ByVal conexao As String, ByVal colabId As Integer, ByVal utilizadorId As Integer, ByVal configuracoes As DataSet) As BError
        ' Saves a batch of configuration rows in a connection and transaction of its own. The
        ' transaction overload does the work, and this wrapper commits only when the merged BError
        ' carries no errors, otherwise it rolls back, so a concurrency conflict leaves the
        ' database untouched. Exceptions are not thrown to the caller but recorded in the returned
        ' BError.
        Dim retorno As New BError()
        ' PersistSecurityInfo keeps the credentials in Connection.ConnectionString after Open. The
        ' transaction overload reads transacao.Connection.ConnectionString to build adapters and
        ' fill a dataset, so without this flag a SQL-authentication string would reach those calls
        ' without its password.
        Dim conexaoCSB As New SqlConnectionStringBuilder(conexao) With {.PersistSecurityInfo = True}
        Dim Transaction As SqlTransaction = Nothing
        Dim Connection As SqlConnection = Nothing
        Try
            Connection = New SqlConnection(conexaoCSB.ConnectionString)
            Connection.Open()
            Transaction = Connection.BeginTransaction
            retorno.Merge(SetConfiguration(Transaction, configuracoes))
            If Not retorno.HasErrors Then
                Transaction.Commit()
            Else
                Transaction.Rollback()
            End If
        Catch ex As System.Exception
            ' The guard covers failures in the constructor, Open or BeginTransaction, where no
            ' transaction exists yet to roll back.
            If Transaction IsNot Nothing Then Transaction.Rollback()
            retorno.SetError(ex)
        Finally
            Connection.Close()
            Transaction = Nothing
        End Try
        Return retorno
    End Function

    ''' <param name="configuracoes">Dataset de configurações</param>
    ''' <remarks>Para existir correcta actualização de configurações, é necessário respeitar o factor de concorrência do datarow na tabela 'AMS_Configuracoes_Modulo'</remarks>
    Public Shared Function SetConfiguration(ByVal transacao As SqlTransaction, ByVal configuracoes As DataSet) As BError

        ' Performs the save inside the caller's transaction and leaves commit or rollback to the
        ' caller. The incoming DataSet must contain a table named by NomeTabela with Modulo, Chave
        ' and Valor columns; a ControlTS column is optional.
        Dim retorno As New BError()
        ' An empty input table is an error and skips all database work, so the caller ends up
        ' rolling back an empty transaction.
        If configuracoes.Tables(NomeTabela).Rows.Count = 0 Then
            retorno.SetError(My.Resources.Messages.NotHaveConfigurationsToSave)
        End If

        If retorno.HasNoErrors Then
            ' confDataSet receives a fresh copy of the stored table. Incoming values are written
            ' onto those rows and only their changes are later sent to the database, so the
            ' caller's DataSet is never itself submitted.
            Dim confDataSet As DataSet = New DataSet
            Dim adaptersDict As New Dictionary(Of String, SqlDataAdapter)
            ' adaptersDict ends up holding the adapters that are bound to the transaction and used
            ' for the write-back below; its keys are only iterated, never looked up by a known
            ' name here.
            DBHelper.SetDataAdapter(transacao.Connection.ConnectionString, adaptersDict, confDataSet, NomeTabela)
            Dim parametros As Object() = Nothing
            DBHelper.LimpaParametros(parametros)
            ' Reads the whole table with no filter, so every stored row is available both for the
            ' timestamp comparison and as a target for new values.
            DBHelper.FillDataSet(transacao.Connection.ConnectionString, $"SELECT * FROM {NomeTabela}",
                                 parametros, confDataSet, NomeTabela)
            Dim existsTS As Boolean = False
            ' Without a ControlTS column the concurrency check is skipped entirely and every value
            ' is written over whatever is stored.
            existsTS = configuracoes.Tables(NomeTabela).Columns.Contains("ControlTS")
            For Each row As DataRow In configuracoes.Tables(NomeTabela).Rows
                If existsTS Then
                    ' A row is checked only when its own timestamp is not Nothing and the stored
                    ' copy has at least one row.
                    If CType(row("ControlTS"), Byte()) IsNot Nothing AndAlso confDataSet IsNot Nothing AndAlso confDataSet.Tables.Contains(NomeTabela) AndAlso confDataSet.Tables(NomeTabela).Rows.Count > 0 Then
                        Try
                            ' The filter finds the stored row with the same module and key. When
                            ' none matches, the incoming row has no stored counterpart and
                            ' SetValorChaveModulo below changes nothing.
                            confDataSet.Tables(NomeTabela).DefaultView.RowFilter = $"Modulo = '{CStr(row("Modulo"))}' AND Chave='{BUtils.ACStr(row("Chave"))}'"

                            If confDataSet.Tables(NomeTabela).DefaultView.Count > 0 Then
                                ' Timestamps are compared byte by byte, because equality on Byte()
                                ' would only compare references. A mismatch means the stored row
                                ' changed after the caller read it. The method then returns
                                ' SetLogChangedError before any Update runs, so none of the batch
                                ' reaches the database, even rows already applied to confDataSet.
                                If Not CType(confDataSet.Tables(NomeTabela).DefaultView(0)("ControlTS"), Byte()).SequenceEqual(CType(row("ControlTS"), Byte())) Then
                                    retorno.SetLogChangedError()
                                    Return retorno
                                End If
                            End If
                        Finally
                            ' The Finally block clears the filter even on the early Return, so the
                            ' next row's lookup and SetValorChaveModulo see the whole table again.
                            confDataSet.Tables(NomeTabela).DefaultView.RowFilter = String.Empty
                        End Try
                    End If
                End If

                ' Arguments go in as Chave then Modulo to match SetValorChaveModulo's parameter
                ' order. Only the Valor column is copied; any other incoming column is ignored.
                SetValorChaveModulo(confDataSet.Tables(NomeTabela), row("Chave"), row("Modulo"), BUtils.ACStr(row("Valor")))
            Next

            ' Each adapter is bound to the transaction before Update, so the writes take part in
            ' it and are committed or rolled back together with everything else the caller does.
            adaptersDict.Keys.ToList.ForEach(Sub(k) DBHelper.SetDataAdapterTransaction(adaptersDict(k), transacao))

            ' GetChanges returns Nothing when no row is marked changed; in that case no Update
            ' runs, yet success is still reported below.
            Dim changedDataSet As DataSet = confDataSet.GetChanges
            If Not IsNothing(changedDataSet) Then
                For Each k As String In adaptersDict.Keys
                    adaptersDict(k).Update(changedDataSet)
                Next
            End If
            ' EditedRecord is set whenever no earlier error occurred, whether or not any row was
            ' actually sent to the database.
            retorno.SetSuccess(BError.enumOperSuccess.EditedRecord)
        End If
        Return retorno
    End Function

    ''' <summary>
    ''' Supplies the fallback when a module/key pair has no stored row. A non-empty defaultValue
    ''' passed by the caller wins over the table below. Otherwise only the pairs listed here produce
    ''' a value, and any other pair yields Nothing. Example: GetDefaultValue("Clientes",
    ''' "FormaFaturacaoDefault") returns "P", while GetDefaultValue("Clientes", "X") returns
    ''' Nothing.
    ''' </summary>
    Private Shared Function GetDefaultValue(ByVal modulo As String, ByVal chave As String, Optional ByVal defaultValue As Object = Nothing) As Object
        Dim retorno As Object = Nothing
        ' defaultValue is an Object, and String.IsNullOrEmpty converts it to text, so a non-string
        ' value such as 0 counts as set because its text "0" is not empty.
        If Not IsNothing(defaultValue) AndAlso Not String.IsNullOrEmpty(defaultValue) Then
            Return defaultValue
        End If
        Select Case modulo
            ' The empty-module branch has no entries, so lookups made with String.Empty, as in
            ' GetValorChave(conexao, chave), always end with Nothing.
            Case String.Empty
                Select Case chave
                    Case String.Empty
                End Select
            Case "ListasTrabalho"
                Select Case chave
                    Case "DistribuirMetodos" : retorno = "T"
                End Select
            Case "Global"
                Select Case chave
                    ' MaxFilesEmailAttachment falls back to -1 when no row exists.
                    Case "MaxFilesEmailAttachment" : retorno = -1
                    ' These two Global defaults apply only to lookups under module Global.
                    ' GetConfiguration reads PathSuporteTecnico and PathAjudaRemota under
                    ' AreaPrivada, so its lookups never receive these values.
                    Case "PathSuporteTecnico" : retorno = "http://www.support.example/clientes.aspx?"
                    Case "PathAjudaRemota" : retorno = "http://www.support.example/help/"
                    Case "MostraAvaliacao" : retorno = True
                    ' Evaluated at call time, so the default reflects whether a debugger is
                    ' attached to the current process when the lookup runs.
                    Case "InDebugMode" : retorno = Debugger.IsAttached
                End Select
            Case "TaskManager"
                Select Case chave
                    ' -1 is the fallback for the notification settings and template ids.
                    ' GetConfiguration treats AptSMTPAccount = -1 as a request to look up the
                    ' default notification account. As text, AptNotif "-1" is not one of the
                    ' letters the AppointmentNotify getter recognises, so it reads as Yes.
                    Case "AptNotif" : retorno = -1
                    Case "AptSMTPAccount" : retorno = -1
                    ' AptTemplateALERT has no entry here. When its row is missing, it reaches the
                    ' integer property as Nothing, which becomes 0 rather than -1.
                    Case "AptTemplateINS", "AptTemplateUPD", "AptTemplateDEL" : retorno = -1
                End Select
            Case "Clientes"
                Select Case chave
                    Case "FormaFaturacaoDefault" : retorno = "P"
                End Select
        End Select
        Return retorno
    End Function

    ''' <summary>
    ''' Convenience overload with a default Filter: read-only rows are included, no detail table is
    ''' loaded and no module restriction applies.
    ''' </summary>
    Public Shared Function GetConfigurationData(ByVal conexao) As DataSet
        Return GetConfigurationData(conexao, New Configurations.Filter)
    End Function

    ''' <summary>
    ''' Builds the main query from the filter and fills it into a DataSet table named NomeTabela.
    ''' When CarregaDetalhes is set, it also adds a second table, AMS_Configuracoes_Modulo_Modulos,
    ''' holding the module links for exactly the keys returned.
    ''' </summary>
    Public Shared Function GetConfigurationData(ByVal conexao As String, ByVal filtro As Configurations.Filter) As DataSet
        Dim retorno As New DataSet
        Dim sql As New StringBuilder
        sql.Append("select ")
        sql.Append("	* ")
        sql.Append("from  ")
        sql.Append("	AMS_Configuracoes_Modulo ")
        sql.Append("Where ")
        ' The always-true condition lets every optional clause below be appended uniformly with
        ' AND.
        sql.AppendFormat("  1=1 ")
        ' MostraConfiguracoesAdmin defaults to True, so rows with IsReadOnly set are hidden only
        ' when a caller turns the flag off.
        If Not filtro.MostraConfiguracoesAdmin Then
            sql.Append("  AND IsReadOnly = 0")
        End If
        ' A Nothing or empty Modulos list applies no module restriction. Otherwise a key is kept
        ' when any link row ties it to one of the IDs; for example, Modulos {3, 7} appends
        ' MM.ModuloID IN (3, 7). The IDs are integers, so they are joined directly into the text.
        If Not IsNothing(filtro.Modulos) AndAlso filtro.Modulos.Any Then
            sql.Append(String.Format("  AND exists (select 1 from AMS_Configuracoes_Modulo_Modulos MM where MM.Modulo = AMS_Configuracoes_Modulo.Modulo AND MM.Chave = AMS_Configuracoes_Modulo.Chave AND MM.ModuloID IN ({0}))", String.Join(", ", filtro.Modulos)))
        End If

        DBHelper.FillDataSet(conexao, sql.ToString, retorno, NomeTabela)

        If filtro.CarregaDetalhes Then
            Dim _modulos_Chaves As New Dictionary(Of String, List(Of String))
            Dim filterList As List(Of String) = New List(Of String)
            ' Groups the loaded rows into a module-to-keys map. For example, rows (Global, A),
            ' (Global, B) and (Docs, C) give Global → [A, B] and Docs → [C]. Distinct on the
            ' module names keeps the dictionary Add calls from colliding.
            retorno.Tables(NomeTabela).Select.Select(Function(r) BUtils.ACStr(r("Modulo"))).Distinct.ToList.ForEach(Sub(modulo)
                                                                                                                   _modulos_Chaves.Add(modulo, retorno.Tables(NomeTabela).Select.Where(Function(r) r("Modulo").Equals(modulo)).Select(Function(r) BUtils.ACStr(r("Chave"))).ToList)
                                                                                                               End Sub)
            ' With no loaded rows the detail query is skipped, and the second table is then absent
            ' from the DataSet, so consumers must check for it.
            If _modulos_Chaves.Keys.Any Then
                For Each modulo In _modulos_Chaves.Keys
                    If _modulos_Chaves(modulo).Any Then
                        ' Joining with "', '" and wrapping the result in quotes turns [A, B] into
                        ' 'A', 'B'. That yields the clause (Modulo = 'Global' AND Chave IN ('A',
                        ' 'B')).
                        Dim chaves = String.Join("', '", _modulos_Chaves(modulo))
                        filterList.Add(String.Format("(Modulo = '{0}' AND Chave IN ('{1}'))", modulo, chaves))
                    End If
                Next
                sql = New StringBuilder
                sql.Append("select ")
                sql.Append("	* ")
                sql.Append("from  ")
                sql.Append("	AMS_Configuracoes_Modulo_Modulos ")
                sql.Append("Where ")
                sql.Append(" 1=1 ")
                ' The per-module clauses are OR-ed, so a detail row is returned when it matches
                ' any one module together with one of that module's keys.
                sql.Append(String.Format(" AND {0}", String.Join(" or ", filterList)))
                DBHelper.FillDataSet(conexao, sql.ToString, retorno, "AMS_Configuracoes_Modulo_Modulos")
            End If
        End If

        Return retorno
    End Function

    ''' <summary>
    ''' Uses the default Filter, so the object is built from all rows, including read-only ones.
    ''' </summary>
    Public Shared Function GetConfiguration(ByVal conexao As String) As Configuration
        Return GetConfiguration(conexao, New Configurations.Filter)
    End Function

    ''' <summary>
    ''' Builds the typed snapshot from a single read of the table, and every property lookup after
    ''' that is done in memory. The exceptions are the default notification account, the remote help
    ''' file name and the stored-procedure check, each of which queries the database again.
    ''' </summary>
    Public Shared Function GetConfiguration(ByVal conexao As String, ByVal filtro As Configurations.Filter) As Configuration
        Dim retorno As Configuration
        Dim ds As DataSet = New DataSet
        Try
            ' dt is the only source for every property below. A filter that hides rows, through
            ' IsReadOnly or Modulos, makes those properties fall back to GetDefaultValue or
            ' Nothing.
            Dim dt As DataTable = GetConfigurationData(conexao, filtro).Tables(NomeTabela)
            ' Top-level properties are read through GetValorChave, that is, under module
            ' AMS_Configuracoes; only UrlApi and UrlApiSampling come from Global. Values arrive as
            ' Object and are converted implicitly to the String properties. A missing row gives
            ' Nothing, because GetDefaultValue has no entries for module AMS_Configuracoes.
            retorno = New Configuration With {.AlertaControlo = GetValorChave(dt, "AlertaControlo"),
                    .AlertaMetRecolha = GetValorChave(dt, "AlertaMetRecolha"),
                    .AlteraTipoAmostra = GetValorChave(dt, "AlteraTipoAmostra"),
                    .appkey = GetValorChave(dt, "appkey"),
                    .AutoValidacao = GetValorChave(dt, "AutoValidacao"),
                    .CalcFormulasSimult = GetValorChave(dt, "CalcFormulasSimult"),
                    .CodCliLanletia = GetValorChave(dt, "CodCliLanletia"),
                    .AcessoClientes = GetValorChave(dt, "AcessoClientes"),
                    .DataNumeracaoAmostra = GetValorChave(dt, "DataNumeracaoAmostra"),
                    .EditarEtiquetas = GetValorChave(dt, "EditarEtiquetas"),
                    .EmailActivo = GetValorChave(dt, "EmailActivo"),
                    .FicheirosHistOrc = GetValorChave(dt, "FicheirosHistOrc"),
                    .FicheirosHistRel = GetValorChave(dt, "FicheirosHistRel"),
                    .FicheirosHistRel2 = GetValorChave(dt, "FicheirosHistRel2"),
                    .GeracaoAA = GetValorChave(dt, "GeracaoAA"),
                    .GeracaoUA = GetValorChave(dt, "GeracaoUA"),
                    .ImpColEmAmostra = GetValorChave(dt, "ImpColEmAmostra"),
                    .ImpListasAntigas = GetValorChave(dt, "ImpListasAntigas"),
                    .ImportaObsColheita = GetValorChave(dt, "ImportaObsColheita"),
                    .ImpotacaoRC = GetValorChave(dt, "ImpotacaoRC"),
                    .ImprimeListas = GetValorChave(dt, "ImprimeListas"),
                    .InsereParamLoteRep = GetValorChave(dt, "InsereParamLoteRep"),
                    .IVA = GetValorChave(dt, "IVA"),
                    .Localidade = GetValorChave(dt, "Localidade"),
                    .ModCQ = GetValorChave(dt, "ModCQ"),
                    .MostraEcraTabPrecos = GetValorChave(dt, "MostraEcraTabPrecos"),
                    .MultiplosTpColheita = GetValorChave(dt, "MultiplosTpColheita"),
                    .NumAmostras = GetValorChave(dt, "NumAmostras"),
                    .Obrig_DC_DA = GetValorChave(dt, "Obrig_DC_DA"),
                    .ParametroConfig = GetValorChave(dt, "ParametroConfig"),
                    .ParametroGeral = GetValorChave(dt, "ParametroGeral"),
                    .PathDocs = GetValorChave(dt, "PathDocs"),
                    .SeparadorDecimal = GetValorChave(dt, "SeparadorDecimal"),
                    .SeparadorDecimalRT = GetValorChave(dt, "SeparadorDecimalRT"),
                    .SeparadorNumerico = GetValorChave(dt, "SeparadorNumerico"),
                    .SeparadorNumericoRT = GetValorChave(dt, "SeparadorNumericoRT"),
                    .SimbMetodoAcred = GetValorChave(dt, "SimbMetodoAcred"),
                    .SMSActivo = GetValorChave(dt, "SMSActivo"),
                    .SMTPSubject = GetValorChave(dt, "SMTPSubject"),
                    .TabelaPrecosGeral = GetValorChave(dt, "TabelaPrecosGeral"),
                    .TipoAmostragem = GetValorChave(dt, "TipoAmostragem"),
                    .TipoEntidade = GetValorChave(dt, "TipoEntidade"),
                    .TipoIntegracao = GetValorChave(dt, "TipoIntegracao"),
                    .TipoListaDefault = GetValorChave(dt, "TipoListaDefault"),
                    .URLIntegBSimple = GetValorChave(dt, "URLIntegBSimple"),
                    .UrlApi = GetValorChaveByModulo(dt, "Global", "UrlApi"),
                    .UrlApiSampling = GetValorChaveByModulo(dt, "Global", "UrlApiSampling"),
                    .UsaConfParam = GetValorChave(dt, "UsaConfParam"),
                    .UsaResultLista = GetValorChave(dt, "UsaResultLista"),
                    .ValidaEtiquetas = GetValorChave(dt, "ValidaEtiquetas"),
                    .ValorizarTpColheita = GetValorChave(dt, "ValorizarTpColheita"),
                    ._regraDecisaoIncerteza = GetValorChave(dt, "RegraDecisaoIncerteza")
                    }

            Dim _AzureCloud = New Configuration.AzureCloud With {.AccountName = GetValorChaveByModulo(dt, "AzureCloud", "AccountName"),
                                                          .AccountSharedKey = GetValorChaveByModulo(dt, "AzureCloud", "AccountSharedKey"),
                                                          .ContainerName = GetValorChaveByModulo(dt, "AzureCloud", "ContainerName")}
            Dim _GeraAmostras = New Configuration.GeraAmostras With {.DHColheita = GetValorChaveByModulo(dt, "GeraAmostras", "DHColheita"),
                                                              .DHEntrada = GetValorChaveByModulo(dt, "GeraAmostras", "DHEntrada")}
            ' OfficeConnectionString falls back to the connection string passed in when the stored
            ' value is missing or blank. Integer settings go through BUtils.ACInt, while the two
            ' grid-size settings use BUtils.ACIntNullable to fill their Nullable properties.
            ' PathAjudaRemota and PathSuporteTecnico are read under AreaPrivada, and
            ' PathAjudaRemota may be overridden further down.
            Dim _Global = New Configuration._Global With {.AppMode = GetValorChaveByModulo(dt, "Global", "AppMode"),
                                                          .AtualizaDataPrevOrigGeraRC = GetValorChaveByModulo(dt, "Global", "AtualizaDataPrevOrigGeraRC"),
                                                          .AUTHTYPE = GetValorChaveByModulo(dt, "Global", "AUTHTYPE"),
                                                          .DefaultProvider = GetValorChaveByModulo(dt, "Global", "DefaultProvider"),
                                                          .EmailAccountID = GetValorChaveByModulo(dt, "Global", "EmailAccountID"),
                                                          .ModoEnvioEmails = GetValorChaveByModulo(dt, "Global", "ModoEnvioEmails"),
                                                          ._OfficeConnectionString = IIf(String.IsNullOrWhiteSpace(GetValorChaveByModulo(dt, "Global", "OfficeConnectionString")), conexao, GetValorChaveByModulo(dt, "Global", "OfficeConnectionString")),
                                                          .PROXY_AUTODETECT = GetValorChaveByModulo(dt, "Global", "PROXY_AUTODETECT"),
                                                          .PROXY_DOMAIN = GetValorChaveByModulo(dt, "Global", "PROXY_DOMAIN"),
                                                          .PROXY_ENABLE = GetValorChaveByModulo(dt, "Global", "PROXY_ENABLE"),
                                                          .PROXY_IP = GetValorChaveByModulo(dt, "Global", "PROXY_IP"),
                                                          .PROXY_PASSW = GetValorChaveByModulo(dt, "Global", "PROXY_PASSW"),
                                                          .PROXY_PORT = GetValorChaveByModulo(dt, "Global", "PROXY_PORT"),
                                                          .PROXY_USER = GetValorChaveByModulo(dt, "Global", "PROXY_USER"),
                                                          .PROXY_WEBPROXY = GetValorChaveByModulo(dt, "Global", "PROXY_WEBPROXY"),
                                                          .TempoNrAmarelo = GetValorChaveByModulo(dt, "Global", "TempoNrAmarelo"),
                                                          .TempoNrVermelho = GetValorChaveByModulo(dt, "Global", "TempoNrVermelho"),
                                                          .TipoTempoAlertaAmostra = GetValorChaveByModulo(dt, "Global", "TipoTempoAlertaAmostra"),
                                                          .WSEnvioEmail = GetValorChaveByModulo(dt, "Global", "WSEnvioEmail"),
                                                          .PathAjudaRemota = GetValorChaveByModulo(dt, "AreaPrivada", "PathAjudaRemota"),
                                                          .PathSuporteTecnico = GetValorChaveByModulo(dt, "AreaPrivada", "PathSuporteTecnico"),
                                                          .MaxFilesEmailAttachment = GetValorChaveByModulo(dt, "Global", "MaxFilesEmailAttachment"),
                                                          .NotificationItemTemplateId = BUtils.ACInt(GetValorChaveByModulo(dt, "Global", "NotificationItemTemplateId")),
                                                          .NotificationTemplateId = BUtils.ACInt(GetValorChaveByModulo(dt, "Global", "NotificationTemplateId")),
                                                          .NotificationTemplateTemplateId = BUtils.ACInt(GetValorChaveByModulo(dt, "Global", "NotificationTemplateTemplateId")),
                                                          .TamanhoFontCamposRichText = BUtils.ACInt(GetValorChaveByModulo(dt, "Geral", "TamanhoFontCamposRichText")),
                                                          .FontCamposRichText = BUtils.ACStr(GetValorChaveByModulo(dt, "Geral", "FontCamposRichText")),
                                                          .NrRegistosGrelhas = BUtils.ACIntNullable(GetValorChaveByModulo(dt, "Global", "NrRegistosGrelhas")),
                                                          .NrRegistosGrelhasComFiltros = BUtils.ACIntNullable(GetValorChaveByModulo(dt, "Global", "NrRegistosGrelhasComFiltros")),
                                                          .InDebugMode = GetValorChaveByModulo(dt, "Global", "InDebugMode")}

            ' _SaveMode receives the raw stored value converted to enumSaveMode; the public
            ' SaveMode getter turns anything other than 1, 2 or 3 into Save_And_Insert.
            Dim _IntroducaoResultados = New Configuration.IntroducaoResultados With {.CalculaUrgenciaAmostra = GetValorChaveByModulo(dt, "IntroducaoResultados", "CalculaUrgenciaAmostra"),
                                                                .Pergunta_AlteraNormaQualidade = GetValorChaveByModulo(dt, "IntroducaoResultados", "Pergunta_AlteraNormaQualidade"),
                                                                .Pergunta_AlteraResultTrat = GetValorChaveByModulo(dt, "IntroducaoResultados", "Pergunta_AlteraResultTrat"),
                                                                .PrioridadeFormulasCQ = GetValorChaveByModulo(dt, "IntroducaoResultados", "PrioridadeFormulasCQ"),
                                                                .RegEquipProd = GetValorChaveByModulo(dt, "IntroducaoResultados", "RegEquipProd"),
                                                                .ValidaAtributosObrigatorios = GetValorChaveByModulo(dt, "IntroducaoResultados", "ValidaAtributosObrigatorios"),
                                                                .AutoRegEquipProd = GetValorChaveByModulo(dt, "IntroducaoResultados", "AutoRegEquipProd"),
                                                                ._SaveMode = GetValorChaveByModulo(dt, "IntroducaoResultados", "SaveMode")}

            Dim _KnowledgeBoard = New Configuration.KnowledgeBoard With {.OnlyCollaboratorsWithProfile = GetValorChaveByModulo(dt, "KnowledgeBoard", "OnlyCollaboratorsWithProfile")}

            ' _DistribuiPorRececionar keeps the raw letter that the DistribuiPorRececionar
            ' property interprets. DistribuirMetodos falls back to "T" through GetDefaultValue
            ' when its row is missing.
            Dim _ListasTrabalho = New Configuration.ListasTrabalho With {.DistribuiInaptos = GetValorChaveByModulo(dt, "ListasTrabalho", "DistribuiInaptos"),
                                                                  .ExecDuplicadoValidacao = GetValorChaveByModulo(dt, "ListasTrabalho", "ExecDuplicadoValidacao"),
                                                                  .SepararPor = GetValorChaveByModulo(dt, "ListasTrabalho", "SepararPor"),
                                                                  ._DistribuiPorRececionar = GetValorChaveByModulo(dt, "ListasTrabalho", "DistribuiPorRececionar"),
                                                                  .DistribuirMetodos = GetValorChaveByModulo(dt, "ListasTrabalho", "DistribuirMetodos")}

            Dim _ManuGrupos = New Configuration.ManuGrupos With {.ActProgramacoes = GetValorChaveByModulo(dt, "ManuGrupos", "ActProgramacoes")}

            Dim _Orcamentos = New Configuration.Orcamentos With {.PermiteCasasDecQtd = GetValorChaveByModulo(dt, "Orcamentos", "PermiteCasasDecQtd")}

            Dim _RelatoriosColheita = New Configuration.RelatoriosColheita With {.Abre_DadosUtente_Auto = GetValorChaveByModulo(dt, "RelatoriosColheita", "Abre_DadosUtente_Auto"),
                                                                          .BaseTabelaPrecos = GetValorChaveByModulo(dt, "RelatoriosColheita", "BaseTabelaPrecos"),
                                                                          .GruposCARC_Default = GetValorChaveByModulo(dt, "RelatoriosColheita", "GruposCARC_Default"),
                                                                          .SelecionaMetodos = GetValorChaveByModulo(dt, "RelatoriosColheita", "SelecionaMetodos")}

            Dim _GeraRelColheita = New Configuration.GeraRelColheita With {.GeraComDataColheita = GetValorChaveByModulo(dt, "GeraRelColheita", "GeraComDataColheita")}

            Dim _RelEnsaio = New Configuration.RelEnsaio With {.Alerta_DiferentesTiposAmostra = GetValorChaveByModulo(dt, "RelEnsaio", "Alerta_DiferentesTiposAmostra"),
                                                        .Alerta_ParametrosPrimariosPIR = GetValorChaveByModulo(dt, "RelEnsaio", "Alerta_ParametrosPrimariosPIR"),
                                                        .InterfaceRules = GetValorChaveByModulo(dt, "RelEnsaio", "InterfaceRules"),
                                                        .AllowMultipleClients = GetValorChaveByModulo(dt, "RelEnsaio", "AllowMultipleClients"),
                                                        .LockResponsavel = GetValorChaveByModulo(dt, "RelEnsaio", "LockResponsavel"),
                                                        .Obriga_Val_ResumoParam = GetValorChaveByModulo(dt, "RelEnsaio", "Obriga_Val_ResumoParam"),
                                                        .Pass_Val_ResumoParam = GetValorChaveByModulo(dt, "RelEnsaio", "Pass_Val_ResumoParam")}

            Dim _TiposColheitas = New Configuration.TiposColheitas With {.ActProgramacoes = GetValorChaveByModulo(dt, "TiposColheitas", "ActProgramacoes")}

            Dim _ValidacaoResultados = New Configuration.ValidacaoResultados With {.FiltroUnidadeLab = GetValorChaveByModulo(dt, "ValidacaoResultados", "FiltroUnidadeLab")}
            Dim _Clientes = New Configuration.Clientes With {.FormaFaturacaoDefault = GetValorChaveByModulo(dt, "Clientes", "FormaFaturacaoDefault")}
            ' AptNotif keeps the raw letter read by AppointmentNotify. The integer members are
            ' filled from the stored values by implicit conversion, and they get -1 when the row
            ' is missing, except AptTemplateALERT.
            Dim _TaskManager As New Configuration.TaskManager With {.AptNotif = GetValorChaveByModulo(dt, "TaskManager", "AptNotif"),
                                                                    .AppointmentNotifyAccount = GetValorChaveByModulo(dt, "TaskManager", "AptSMTPAccount"),
                                                                    .AppointmentInsertTemplate = GetValorChaveByModulo(dt, "TaskManager", "AptTemplateINS"),
                                                                    .AppointmentUpdateTemplate = GetValorChaveByModulo(dt, "TaskManager", "AptTemplateUPD"),
                                                                    .AppointmentDeleteTemplate = GetValorChaveByModulo(dt, "TaskManager", "AptTemplateDEL"),
                                                                    .AppointmentAlertTemplate = GetValorChaveByModulo(dt, "TaskManager", "AptTemplateALERT")}

            Dim _Equipamentos As New Configuration.Equipamentos With {.FiltroDataDefault = GetValorChaveByModulo(dt, "Equipamentos", "FiltroDataDefault")}

            Dim _ImpBoletins As New Configuration.ImpBoletins With {.NotasObservacoes = GetValorChaveByModulo(dt, "ImpBoletins", "NotasObservacoes")}

            Dim _ProgExecucao As New Configuration.ProgExecucao With {.FinalizadoFinalizado = GetValorChaveByModulo(dt, "ProgExecucao", "FinalizadoFinalizado"),
                                                .PrevistoPendente = GetValorChaveByModulo(dt, "ProgExecucao", "PrevistoPendente"),
                                                .ProgressoAnulado = GetValorChaveByModulo(dt, "ProgExecucao", "ProgressoAnulado"),
                                                .ProgressoExecucao = GetValorChaveByModulo(dt, "ProgExecucao", "ProgressoExecucao"),
                                                .ProgressoFinalizado = GetValorChaveByModulo(dt, "ProgExecucao", "ProgressoFinalizado"),
                                                .ProgressoInscricao = GetValorChaveByModulo(dt, "ProgExecucao", "ProgressoInscricao"),
                                                .CalendarizacaoAlterada = GetValorChaveByModulo(dt, "ProgExecucao", "CalendarizacaoAlterada"),
                                                .AlertRegistration = GetValorChaveByModulo(dt, "ProgExecucao", "AlertRegistration"),
                                                .AlertSendResults = GetValorChaveByModulo(dt, "ProgExecucao", "AlertSendResults")}

            Dim _FormacaoExecucao As New Configuration.Formacao With {.FormacaoRegistada = GetValorChaveByModulo(dt, "Formacao", "FormacaoRegistada"),
                                                .FormacaoAnulada = GetValorChaveByModulo(dt, "Formacao", "FormacaoAnulada"),
                                                .FormacaoEfetuada = GetValorChaveByModulo(dt, "Formacao", "FormacaoEfetuada")}

            Dim _Docs As New Configuration.Docs With {.DefaultCOPE = GetValorChaveByModulo(dt, "Docs", "DefaultCOPE")}

            ' -1 means no specific account, so the first row flagged IsDefault in WNotifAccount is
            ' used instead. A failure in that query is logged and leaves -1 in place.
            If _TaskManager.AppointmentNotifyAccount = -1 Then
                Try
                    _TaskManager.AppointmentNotifyAccount = CInt(DBHelper.ExecuteScalar(conexao, "SELECT TOP 1 id FROM WNotifAccount WHERE IsDefault = '1'"))
                Catch ex As Exception
                    BError.LogSystemError(ex)
                End Try
            End If

            Try
                ' A local help file wins over the configured path. The file name stored in
                ' AMS_RemoteHelp for the current UI culture is looked up in the application
                ' directory, and only a file that exists replaces PathAjudaRemota. Any exception
                ' here is logged and the configured value is kept, so this step never stops the
                ' configuration from loading.
                Dim _pathAjudaRemota As String = IO.Path.Combine(My.Application.Info.DirectoryPath, GetRemoteHelpFileName(conexao))
                If IO.File.Exists(_pathAjudaRemota) Then
                    _Global.PathAjudaRemota = _pathAjudaRemota
                End If
            Catch ex As Exception
                BError.LogSystemError(ex)
            End Try

            ' True only when a stored procedure named sp_ValidaRegistosOperacao exists. In
            ' sys.objects, type 'P' selects procedures, and the query yields 1 only when a match
            ' is found.
            retorno.ExisteProcedimentoValidaRegistosOperacao = BUtils.ACBool(DBHelper.ExecuteScalar(conexao, "SELECT 1 FROM sys.objects WHERE name = 'sp_ValidaRegistosOperacao' AND type = 'P'"))

            ' The PORTALS keys contain dots, which the RowFilter accepts inside quoted values.
            ' AllowLogin and AllowOAuth are true only for the exact text "1". A missing row
            ' compares as Nothing, which VB treats as an empty string, so it gives False.
            Dim _Portals = New Configuration.Portals With {.Authentication_Assembly = GetValorChaveByModulo(dt, "PORTALS", "Authentication.Assembly"),
                                                           .Authentication_Class = GetValorChaveByModulo(dt, "PORTALS", "Authentication.Class"),
                                                           .Authentication_AllowLogin = GetValorChaveByModulo(dt, "PORTALS", "Authentication.AllowLogin") = "1",
                                                           .Authentication_AllowOAuth = GetValorChaveByModulo(dt, "PORTALS", "Authentication.AllowOAuth") = "1",
                                                           .Authentication_OAuthLinkURL = GetValorChaveByModulo(dt, "PORTALS", "Authentication.OAuthLinkURL"),
                                                           .Authentication_OAuthLinkText = GetValorChaveByModulo(dt, "PORTALS", "Authentication.OAuthLinkText"),
                                                           .Authentication_OAuthLinkInfo = GetValorChaveByModulo(dt, "PORTALS", "Authentication.OAuthLinkInfo")}

            Dim _GDPR = New Configuration.GDPR With {.Folder = GetValorChaveByModulo(dt, "GDPR", "Folder")}

            ' Every section object is created even when none of its keys exist, so callers can
            ' read a member of any Configuration_ section without a null check on the section
            ' itself.
            With retorno
                .Configuration_TaskManager = _TaskManager
                .Configuration_Clientes = _Clientes
                .Configuration_AzureCloud = _AzureCloud
                .Configuration_GeraAmostras = _GeraAmostras
                .Configuration_IntroducaoResultados = _IntroducaoResultados
                .Configuration_ListasTrabalho = _ListasTrabalho
                .Configuration_ManuGrupos = _ManuGrupos
                .Configuration_Orcamentos = _Orcamentos
                .Configuration_RelatoriosColheita = _RelatoriosColheita
                .Configuration_GeraRelColheita = _GeraRelColheita
                .Configuration_RelEnsaio = _RelEnsaio
                .Configuration_TiposColheitas = _TiposColheitas
                .Configuration_ValidacaoResultados = _ValidacaoResultados
                .Configuration_Global = _Global
                .Configuration_Equipamentos = _Equipamentos
                .Configuration_ImpBoletins = _ImpBoletins
                .Configuration_KnowledgeBoard = _KnowledgeBoard
                .Configuration_ProgExecucao = _ProgExecucao
                .Configuration_Formacao = _FormacaoExecucao
                .Configuration_Docs = _Docs
                .Configuration_PORTALS = _Portals
                .Configuration_GDPR = _GDPR
            End With


        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception whose message contains LastGetKey (the
            ' filter of the last in-memory lookup on this thread) followed by the original
            ' message. The original exception is not attached as InnerException. When the failure
            ' happens before the first lookup, LastGetKey still holds a value from an earlier call
            ' on the same thread.
            Throw New Exception("Erro 'GetConfiguration': " & LastGetKey & vbNewLine & vbNewLine & ex.Message)
        End Try

        Return retorno
    End Function

    ''' <summary>
    ''' Returns the help file name registered for the current UI culture name, such as pt-PT, taken
    ''' as the scalar result of the query. The culture comes from My.Application.Culture, not from
    ''' the database.
    ''' </summary>
    Private Shared Function GetRemoteHelpFileName(ByVal conexao As String) As String
        Dim Language As String = My.Application.Culture.Name
        ' Abrir sql de leitura do ficheiro de ajuda
        Dim sql As New StringBuilder
        sql.Append("SELECT ")
        sql.Append("   FileName  ")
        sql.Append("FROM ")
        sql.Append("   AMS_RemoteHelp ")
        sql.Append("WHERE ")
        sql.AppendFormat("   Language = '{0}' ", Language)
        Return DBHelper.ExecuteScalar(conexao, sql.ToString, Nothing)
    End Function

    ''' <summary>
    ''' Top-level keys are stored under the module AMS_Configuracoes. Because GetDefaultValue has no
    ''' entries for that module, a missing key yields defaultValue when it is non-empty and Nothing
    ''' otherwise.
    ''' </summary>
    Private Shared Function GetValorChave(ByVal data As DataTable, ByVal chave As String, ByVal defaultValue As Object) As Object
        Return GetValorChaveByModulo(data, "AMS_Configuracoes", chave, defaultValue)
    End Function

    ''' <summary>
    ''' String form used by GetConfiguration; the Object result is converted implicitly to String.
    ''' </summary>
    Private Shared Function GetValorChave(ByVal data As DataTable, ByVal Chave As String) As String
        Return GetValorChave(data, Chave, Nothing)
    End Function

    ''' <summary>
    ''' LastGetKey is assigned before the Select, so if evaluating the filter throws,
    ''' GetConfiguration's error message names this pair. When several rows match, the first one
    ''' returned by Select wins; when none match, GetDefaultValue decides.
    ''' </summary>
    Private Shared Function GetValorChaveByModulo(ByVal data As DataTable, ByVal modulo As String, ByVal chave As String, ByVal defaultValue As Object) As Object
        LastGetKey = $"Modulo = '{modulo}' and Chave = '{chave}'"
        If data.Select(LastGetKey).Any Then
            Return data.Select(LastGetKey).First.Item("Valor")
        End If

        Return GetDefaultValue(modulo, chave, defaultValue)
    End Function

    ''' <summary>
    ''' Without a caller default, a missing pair returns whatever GetDefaultValue lists for it, or
    ''' Nothing, converted to String.
    ''' </summary>
    Private Shared Function GetValorChaveByModulo(ByVal data As DataTable, ByVal modulo As String, ByVal chave As String) As String
        Return GetValorChaveByModulo(data, modulo, chave, Nothing)
    End Function

    ''' <summary>
    ''' Changes Valor only on an existing row of the given table; an unknown pair is skipped without
    ''' notice, so SetConfiguration cannot create new keys. It takes chave before modulo, the
    ''' reverse of GetValorChaveByModulo.
    ''' </summary>
    Private Shared Sub SetValorChaveModulo(ByVal data As DataTable, ByVal chave As String, ByVal modulo As String, ByVal valor As String)
        If data.Select(String.Format("Modulo = '{0}' and Chave = '{1}'", modulo, chave)).Any Then
            data.Select(String.Format("Modulo = '{0}' and Chave = '{1}'", modulo, chave)).First.Item("Valor") = valor
        End If
    End Sub

    ''' <summary>
    ''' Reads the application's identity as one row. The name, version directory and database
    ''' version come from the Empresa row with the lowest EmpresaID, and AppKey comes from the
    ''' Global configuration row. Any failure returns Nothing instead of throwing, so callers must
    ''' handle Nothing.
    ''' </summary>
    Public Shared Function GetApplication(ByVal conexao As String) As Application
        Try
            Dim sql As New StringBuilder
            sql.Append("select ")
            sql.Append("	(SELECT TOP 1 NomeComercial FROM Empresa ORDER BY EmpresaID ASC) as AppName ")
            sql.Append("	,(select Valor from AMS_Configuracoes_Modulo where Chave='AppKey' and Modulo='Global') as AppKey ")
            sql.Append("	,(SELECT TOP 1 DirVersao FROM Empresa ORDER BY EmpresaID ASC) as VersionDirectory ")
            sql.Append("	,(SELECT TOP 1 Versao FROM Empresa ORDER BY EmpresaID ASC) as DataBaseVersion ")

            Dim _conn As SqlConnectionStringBuilder = New SqlConnectionStringBuilder(conexao)
            ' A 3-second connect timeout is imposed only when the caller's string names none, so
            ' an unreachable server fails quickly. An explicit timeout written in either spelling
            ' is left alone.
            If Not (conexao.ToLower.Contains("connect timeout") OrElse conexao.ToLower.Contains("connection timeout")) Then _conn.ConnectTimeout = 3
            Dim ds As DataSet = DBHelper.ExecuteDataSet(_conn.ConnectionString, sql.ToString)
            ' Only the first row is read; the Application constructor turns its AppKey into the
            ' application type and display name.
            Return New Application(ds.Tables(0).AsEnumerable.First)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Read-only helper: the transaction is rolled back after the read. On failure the exception
    ''' is passed on to the caller.
    ''' </summary>
    Private Shared Function GetConfigDataSet(ByVal conexao As String, ByVal tabela As String, ByVal campo As String, ByVal where As String) As DataSet
        ' Opens a connection and transaction of its own only to run the read through the
        ' transaction overload.
        Dim dsRetorno As DataSet = Nothing
        Dim conexaoCSB As New SqlConnectionStringBuilder(conexao) With {.PersistSecurityInfo = True}
        Dim Transaction As SqlTransaction = Nothing
        Dim Connection As SqlConnection = Nothing
        Try
            Connection = New SqlConnection(conexaoCSB.ConnectionString)
            Connection.Open()
            Transaction = Connection.BeginTransaction
            dsRetorno = GetConfigDataSet(Transaction, tabela, campo, where)
            ' Rolled back even on success because nothing was written; this ends the transaction
            ' before the connection is closed.
            Transaction.Rollback()

        Catch ex As System.Exception
            If Transaction IsNot Nothing Then Transaction.Rollback()
            ' Throw with no argument passes the exception on with its original stack trace.
            Throw

        Finally
            Connection.Close()
            Transaction = Nothing

        End Try
        Return dsRetorno
    End Function

    ''' <summary>
    ''' Builds "select &lt;campo&gt; valor from &lt;tabela&gt; where &lt;where&gt;". The alias lets
    ''' callers read the column as "valor" whatever field was requested. The where text is inserted
    ''' as given, so callers escape values themselves, as the GetValorChave overloads do by doubling
    ''' single quotes.
    ''' </summary>
    Private Shared Function GetConfigDataSet(ByVal transacao As SqlTransaction, ByVal tabela As String, ByVal campo As String, ByVal where As String) As DataSet
        Dim retorno As New DataSet
        Dim sql As New StringBuilder
        sql.Append("select ")
        sql.Append(campo & " valor")
        sql.Append(" from ")
        sql.Append(tabela)
        sql.Append(" where " & where)
        DBHelper.FillDataSet(transacao, sql.ToString, retorno, "config")
        Return retorno
    End Function

    Public Shared Function GetValorChave(ByVal conexao As String, ByVal chave As String) As Object
        ' Looks up a top-level key under module AMS_Configuracoes, doubling any quote in the key,
        ' so O'X becomes 'O''X'. When no row exists, GetDefaultValue(String.Empty, chave) always
        ' yields Nothing, because that branch has no entries.
        Dim config As DataSet = GetConfigDataSet(conexao, NomeTabela, "Valor", $"Modulo = '{"AMS_Configuracoes"}' and Chave = '{Replace(chave, "'", "''")}'")
        If config.Tables(0).Rows.Count > 0 Then
            Return config.Tables(0).Rows(0).Item("valor")
        Else
            Return Configurations.GetDefaultValue(String.Empty, chave)
        End If
    End Function

    ''' <summary>
    ''' Works like the single-key overload but for any module, with GetDefaultValue(modulo, chave)
    ''' as the fallback; for example, a missing ListasTrabalho/DistribuirMetodos row returns "T".
    ''' </summary>
    Public Shared Function GetValorChave(ByVal conexao As String, ByVal modulo As String, ByVal chave As String) As Object
        Dim config As DataSet = GetConfigDataSet(conexao, NomeTabela, "Valor", $"Modulo = '{Replace(modulo, "'", "''")}' and Chave = '{Replace(chave, "'", "''")}'")
        If config.Tables(0).Rows.Count > 0 Then
            Return config.Tables(0).Rows(0).Item("valor")
        Else
            Return GetDefaultValue(modulo, chave)
        End If
    End Function

    ''' <summary>
    ''' Reads within the caller's transaction and neither commits nor rolls it back, so it sees
    ''' uncommitted changes made earlier in that transaction.
    ''' </summary>
    Public Shared Function GetValorChave(ByVal transacao As SqlTransaction, ByVal modulo As String, ByVal chave As String) As Object
        Dim config As DataSet = GetConfigDataSet(transacao, NomeTabela, "Valor", $"Modulo = '{Replace(modulo, "'", "''")}' and Chave = '{Replace(chave, "'", "''")}'")
        If config.Tables(0).Rows.Count > 0 Then
            Return config.Tables(0).Rows(0).Item("valor")
        Else
            Return GetDefaultValue(modulo, chave)
        End If
    End Function

    ''' <summary>
    ''' Returns the user's value for the pair when one is set, otherwise the global value. It runs
    ''' in a transaction of its own that is always rolled back. On any exception the transaction is
    ''' rolled back and Nothing is returned, with no error reaching the caller.
    ''' </summary>
    Public Shared Function GetValorChave(ByVal conexao As String, ByVal modulo As String, ByVal chave As String, ByVal utilizadorId As Integer) As Object
        Dim retorno As Object = Nothing
        Dim conexaoCSB As New SqlConnectionStringBuilder(conexao) With {.PersistSecurityInfo = True}
        Dim Transaction As SqlTransaction = Nothing
        Dim Connection As SqlConnection = Nothing
        Try
            Connection = New SqlConnection(conexaoCSB.ConnectionString)
            Connection.Open()
            Transaction = Connection.BeginTransaction
            retorno = GetValorChave(Transaction, modulo, chave, utilizadorId)
            Transaction.Rollback()
        Catch ex As System.Exception
            If Transaction IsNot Nothing Then Transaction.Rollback()
        Finally
            Connection.Close()
            Transaction = Nothing
        End Try
        Return retorno
    End Function

    ''' <summary>
    ''' Resolves the value in one parameterised query: first the user's row in
    ''' AMS_Configuracoes_Modulo_Users, then the global row. NULLIF turns an empty user value into
    ''' NULL, so an empty override falls through to the global value. When neither row exists the
    ''' result is an empty string, and GetDefaultValue is not consulted. Examples: user '' with
    ''' global 'S' gives 'S'; no user row and no global row gives ''.
    ''' </summary>
    Public Shared Function GetValorChave(ByVal transacao As SqlTransaction, ByVal modulo As String, ByVal chave As String, ByVal utilizadorId As Integer) As Object
        Dim arParam As Object() = Nothing
        DBHelper.LimpaParametros(arParam)
        DBHelper.AdicionaParametros(arParam, "Modulo", SqlDbType.VarChar, modulo)
        DBHelper.AdicionaParametros(arParam, "Chave", SqlDbType.VarChar, chave)
        DBHelper.AdicionaParametros(arParam, "UserId", SqlDbType.Int, utilizadorId)
        Dim sql As New StringBuilder
        sql.Append("SELECT  ")
        sql.Append(" isnull(nullif(( ")
        sql.Append("				SELECT Valor ")
        sql.Append("				FROM AMS_Configuracoes_Modulo_Users ")
        sql.Append("				WHERE  ")
        sql.Append("					Modulo = @Modulo ")
        sql.Append("					AND Chave = @Chave ")
        sql.Append("					AND UserId = @UserId), ''),  ")
        sql.Append(" isnull((( ")
        sql.Append("			SELECT Valor ")
        sql.Append("			FROM AMS_Configuracoes_Modulo ")
        sql.Append("			WHERE Modulo = @Modulo ")
        sql.Append("				AND Chave = @Chave)), '')) ")
        Return DBHelper.ExecuteScalar(transacao, sql.ToString, arParam)
    End Function

    '''<summary> Devolve as configurações de uma lista de módulos e chaves passada por parâmtro. </summary>
    ''' <param name="modulosChaves">Lista de módulos e chaves</param>
    Public Shared Function GetValoresChaves(ByVal conexao As String, ByVal modulosChaves As List(Of ParModuloChave), ByVal utilizadorId As Integer) As List(Of ParModuloChave)
        Dim arParam As Object() = Nothing
        DBHelper.LimpaParametros(arParam)

        Dim count As Integer = 0
        Dim filterList As New List(Of String)

        For Each modChav In modulosChaves
            DBHelper.AdicionaParametros(arParam, "Modulo" & count, SqlDbType.VarChar, modChav.Modulo)
            DBHelper.AdicionaParametros(arParam, "Chave" & count, SqlDbType.VarChar, modChav.Chave)

            Dim chave_modulo_filter As New StringBuilder
            ' For index 1 this produces (Modulo = @Modulo1 AND Chave = @Chave1). The same count
            ' feeds both the parameter names and the text, so the two stay aligned.
            chave_modulo_filter.AppendFormat(" (Modulo = @Modulo{0}  AND Chave = @Chave{0} )", count)
            filterList.Add(chave_modulo_filter.ToString)
            count += 1
        Next

        DBHelper.AdicionaParametros(arParam, "UserId", SqlDbType.Int, utilizadorId)

        ' The same filter text is used in both CTEs, so user rows and global rows are restricted
        ' to the same pairs.
        Dim filter_str As String = String.Join(" or ", filterList)
        Dim sql As New StringBuilder
        sql.Append("WITH ")
        sql.Append("config_user as ( ")
        sql.Append("	SELECT chave, modulo, valor ")
        sql.Append("	FROM AMS_Configuracoes_Modulo_Users ")
        sql.Append("	WHERE  (")
        sql.Append(filter_str)
        sql.Append(")	AND UserId = @UserId ")
        sql.Append("), ")
        sql.Append("config as ( ")
        sql.Append("  SELECT Chave, Modulo, Valor ")
        sql.Append("  FROM AMS_Configuracoes_Modulo ")
        sql.Append("  WHERE ")
        sql.Append(filter_str)
        sql.Append(")	")
        sql.Append(" SELECT isnull(config_user.chave, config.chave) AS chave ")
        sql.Append(" 	,isnull(config_user.modulo, config.modulo) AS modulo ")
        sql.Append(" 	,CASE  ")
        sql.Append(" 		WHEN config_user.chave IS NULL ")
        sql.Append(" 			THEN config.valor ")
        sql.Append(" 		ELSE config_user.valor ")
        sql.Append(" 		END AS valor ")
        sql.Append(" FROM config_user ")
        ' RIGHT JOIN keeps every matching global row and attaches the user row when one exists.
        ' Pairs found only in the user table, or in neither table, are absent from the result, so
        ' the returned list can be shorter than the input and follows database order. Unlike the
        ' single-key query, an empty user value is returned as is rather than falling back to the
        ' global value.
        sql.Append(" RIGHT JOIN config ON config_user.chave = config.chave ")
        sql.Append(" 	AND config_user.modulo = config.modulo ")

        Dim config As New DataSet
        DBHelper.FillDataSet(conexao, sql.ToString, arParam, config, "configs")


        ' Field(Of String) gives Nothing for a database NULL, so Valor is Nothing when the stored
        ' value is NULL.
        Return (From c In config.Tables("configs") Select
               New ParModuloChave With {
                   .Chave = c.Field(Of String)("chave"),
                   .Modulo = c.Field(Of String)("modulo"),
                   .Valor = c.Field(Of String)("valor")}).ToList()
    End Function

    ''' <summary>
    ''' Stores a per-user value in one batch that updates the user's existing row or inserts it when
    ''' absent, so repeated calls rewrite the same row. It runs on the connection string, outside
    ''' any caller transaction.
    ''' </summary>
    Public Shared Sub SetValorChave(ByVal conexao As String, ByVal modulo As String, ByVal chave As String, ByVal utilizadorId As Integer, ByVal valor As String)
        Dim arParam As Object() = Nothing
        DBHelper.LimpaParametros(arParam)
        DBHelper.AdicionaParametros(arParam, "Modulo", SqlDbType.VarChar, modulo)
        DBHelper.AdicionaParametros(arParam, "Chave", SqlDbType.VarChar, chave)
        DBHelper.AdicionaParametros(arParam, "UserId", SqlDbType.Int, utilizadorId)
        DBHelper.AdicionaParametros(arParam, "Valor", SqlDbType.VarChar, valor)
        Dim sql As New StringBuilder
        sql.Append("if exists (select ")
        sql.Append("				1 ")
        sql.Append("			from ")
        sql.Append("				AMS_Configuracoes_Modulo_Users ")
        sql.Append("			where ")
        sql.Append("				Modulo=@Modulo ")
        sql.Append("				and Chave=@Chave ")
        sql.Append("				and UserId=@UserId) ")
        sql.Append("begin ")
        sql.Append("	update ")
        sql.Append("		AMS_Configuracoes_Modulo_Users ")
        sql.Append("	set ")
        sql.Append("		Valor=@Valor ")
        sql.Append("	where ")
        sql.Append("		Modulo=@Modulo ")
        sql.Append("		and Chave=@Chave ")
        sql.Append("		and UserId=@UserId ")
        sql.Append("end ")
        sql.Append("else ")
        sql.Append("begin ")
        sql.Append("	insert into ")
        sql.Append("		AMS_Configuracoes_Modulo_Users (Modulo, Chave, UserId, Valor) ")
        sql.Append("	values ")
        sql.Append("		(@Modulo, @Chave, @UserId, @Valor) ")
        sql.Append("end ")
        DBHelper.ExecuteUpdate(conexao, sql.ToString, arParam)
    End Sub

    ''' <summary>
    ''' Updates a global value in a transaction of its own. The transaction overload reports
    ''' failures in its BError instead of throwing. This wrapper therefore commits only on success,
    ''' and turns a BError with errors into a BErrorException once the connection is closed.
    ''' </summary>
    Public Shared Sub SetValorChave(ByVal conexao As String, ByVal modulo As String, ByVal chave As String, ByVal valor As String)
        Dim retorno As New BError
        Dim conexaoCSB As New SqlConnectionStringBuilder(conexao) With {.PersistSecurityInfo = True}
        Dim Transaction As SqlTransaction = Nothing
        Dim Connection As SqlConnection = Nothing
        Try
            Connection = New SqlConnection(conexaoCSB.ConnectionString)
            Connection.Open()
            Transaction = Connection.BeginTransaction
            retorno.Merge(SetValorChave(Transaction, modulo, chave, valor))
            If retorno.HasNoErrors Then
                Transaction.Commit()
            Else
                Transaction.Rollback()
            End If
        Catch ex As System.Exception
            If Transaction IsNot Nothing Then Transaction.Rollback()
            retorno.SetError(ex)
            ' Rethrows the original exception, so the HasErrors check after the Try block is not
            ' reached on this path.
            Throw
        Finally
            Connection.Close()
            Transaction = Nothing
        End Try
        If retorno.HasErrors Then
            Throw New Exceptions.BErrorException(retorno)
        End If

    End Sub

    ''' <summary>
    ''' Changes Valor on an existing global row only. A missing pair is not inserted, and zero
    ''' affected rows is not reported as an error. Only a -1 result from ExecuteUpdate, or an
    ''' exception (which is also logged), sets an error in the returned BError. The function has no
    ''' As clause, so the BError is returned typed as Object.
    ''' </summary>
    Public Shared Function SetValorChave(ByVal transacao As SqlTransaction, ByVal modulo As String, ByVal chave As String, ByVal valor As String)
        Dim retorno As New BError
        Try
            Dim arParam As Object() = Nothing
            DBHelper.LimpaParametros(arParam)
            DBHelper.AdicionaParametros(arParam, "Modulo", SqlDbType.VarChar, modulo)
            DBHelper.AdicionaParametros(arParam, "Chave", SqlDbType.VarChar, chave)
            DBHelper.AdicionaParametros(arParam, "Valor", SqlDbType.VarChar, valor)

            Dim sql As New StringBuilder
            sql.AppendLine("update ")
            sql.AppendLine("	AMS_Configuracoes_Modulo ")
            sql.AppendLine("set ")
            sql.AppendLine("	Valor=@Valor ")
            sql.AppendLine("where ")
            sql.AppendLine("	Modulo=@Modulo ")
            sql.AppendLine("	and Chave=@Chave ")
            If BUtils.ACInt(DBHelper.ExecuteUpdate(transacao, sql.ToString, arParam)) = -1 Then
                retorno.SetError("Erro ao atualizar configuração")
            End If

        Catch ex As Exception
            BError.LogSystemError(ex)
            retorno.SetError(ex)
        End Try

        Return retorno
    End Function

    ''' <summary>
    ''' Typed snapshot of the configuration, built by GetConfiguration. Most members hold the stored
    ''' values as text. Some sections keep a Friend raw field filled by GetConfiguration and expose
    ''' an interpreted public property over it, so code outside the assembly cannot set the raw text
    ''' directly.
    ''' </summary>
    Public Class Configuration

        'Inserir na tabela das configurações
        'Alterar tabela 'VSPDadosApp_Configuracoes'
        'Alterar view 'VSPDadosApp_Configuracoes_Cmb'

        Public Property AcessoClientes As String
        Public Property AlertaControlo As String
        Public Property AlertaMetRecolha As String
        Public Property AlteraTipoAmostra As String
        Public Property appkey As String
        Public Property AutoValidacao As String
        Public Property CalcFormulasSimult As String
        Public Property CodCliLanletia As String
        Public Property DataNumeracaoAmostra As String
        Public Property EditarEtiquetas As String
        Public Property EmailActivo As String
        Public Property FicheirosHistOrc As String
        Public Property FicheirosHistRel As String
        Public Property FicheirosHistRel2 As String
        Public Property GeracaoAA As String
        Public Property GeracaoUA As String
        Public Property ImpColEmAmostra As String
        Public Property ImpListasAntigas As String
        Public Property ImportaObsColheita As String
        Public Property ImpotacaoRC As String
        Public Property ImprimeListas As String
        Public Property InsereParamLoteRep As String
        Public Property IVA As String
        Public Property Localidade As String
        Public Property ModCQ As String
        Public Property MostraEcraTabPrecos As String
        Public Property MultiplosTpColheita As String
        Public Property NumAmostras As String
        Public Property Obrig_DC_DA As String
        Public Property ParametroConfig As String
        Public Property ParametroGeral As String
        Public Property PathDocs As String
        Public Property SeparadorDecimal As String
        Public Property SeparadorDecimalRT As String
        Public Property SeparadorNumerico As String
        Public Property SeparadorNumericoRT As String
        Public Property SimbMetodoAcred As String
        Public Property SMSActivo As String
        Public Property SMTPSubject As String
        Public Property TabelaPrecosGeral As String
        Public Property TipoAmostragem As String
        Public Property TipoEntidade As String
        Public Property TipoIntegracao As String
        Public Property TipoListaDefault As String
        Public Property URLIntegBSimple As String
        Public Property UrlApi As String
        Public Property UrlApiSampling As String
        Public Property UsaConfParam As String
        Public Property UsaResultLista As String
        Public Property ValidaEtiquetas As String
        Public Property ValorizarTpColheita As String

        ''' <summary>
        ''' Set by GetConfiguration from a sys.objects check for sp_ValidaRegistosOperacao, not from
        ''' the configuration table.
        ''' </summary>
        Public Property ExisteProcedimentoValidaRegistosOperacao As Boolean

        Public Property Configuration_ManuGrupos As ManuGrupos
        Public Property Configuration_Clientes As Clientes
        Public Property Configuration_TaskManager As TaskManager
        Public Property Configuration_AzureCloud As AzureCloud
        Public Property Configuration_Equipamentos As Equipamentos
        Public Property Configuration_GeraAmostras As GeraAmostras
        Public Property Configuration_IntroducaoResultados As IntroducaoResultados
        Public Property Configuration_ListasTrabalho As ListasTrabalho
        Public Property Configuration_Orcamentos As Orcamentos
        Public Property Configuration_RelatoriosColheita As RelatoriosColheita
        Public Property Configuration_GeraRelColheita As GeraRelColheita
        Public Property Configuration_RelEnsaio As RelEnsaio
        Public Property Configuration_TiposColheitas As TiposColheitas
        Public Property Configuration_ValidacaoResultados As ValidacaoResultados
        Public Property Configuration_Global As _Global
        Public Property Configuration_ImpBoletins As ImpBoletins
        Public Property Configuration_KnowledgeBoard As KnowledgeBoard
        Public Property Configuration_ProgExecucao As ProgExecucao
        Public Property Configuration_Formacao As Formacao

        Public Property Configuration_Docs As Docs

        Public Property Configuration_PORTALS As Portals

        'Inserir na tabela das configurações
        'Alterar tabela 'VSPDadosApp_Configuracoes'
        'Alterar view 'VSPDadosApp_Configuracoes_Cmb'

        Public ReadOnly Property RegraDecisaoIncerteza() As UncertaintyDecisionRulesService.UncertaintyDecisionRules
            Get
                ' Interprets the stored text of RegraDecisaoIncerteza: 1, 2 and 3 select the three
                ' defined rules, and other numbers give NaoDefinida. The text is compared against
                ' integer cases, so "2" matches Case 2.
                Select Case _regraDecisaoIncerteza
                    Case 1
                        Return UncertaintyDecisionRulesService.UncertaintyDecisionRules.NaoConsiderada
                    Case 2
                        Return UncertaintyDecisionRulesService.UncertaintyDecisionRules.ConsideradaMinimizadaConsumidor
                    Case 3
                        Return UncertaintyDecisionRulesService.UncertaintyDecisionRules.ConsideradaMinimizadaProdutor
                    Case Else
                        Return UncertaintyDecisionRulesService.UncertaintyDecisionRules.NaoDefinida
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Raw stored value, written by GetConfiguration and read only through
        ''' RegraDecisaoIncerteza.
        ''' </summary>
        Friend _regraDecisaoIncerteza As String

        Public Property Configuration_GDPR As GDPR

        Public Class Clientes
            Public Property FormaFaturacaoDefault As String
        End Class

        Public Class ManuGrupos
            Public Property ActProgramacoes As String
        End Class

        ''' <summary>
        ''' Scheduling notification settings; AptNotif stores the raw letter, and AppointmentNotify
        ''' maps between that letter and enumNotify.
        ''' </summary>
        Public Class TaskManager
            ''' <summary>
            ''' Friend, so only code in this assembly sees the raw letter; callers outside the
            ''' assembly use AppointmentNotify.
            ''' </summary>
            Friend Property AptNotif As String

            ''' <summary>
            ''' Template da tarefa para agendamento de inserção em serviço
            ''' </summary>
            Public Property AppointmentInsertTemplate As Integer


            ''' <summary>
            ''' Template da tarefa para agendamento de atualização em serviço
            ''' </summary>
            Public Property AppointmentUpdateTemplate As Integer

            ''' <summary>
            ''' Template da tarefa para agendamento de remoção em serviço
            ''' </summary>
            Public Property AppointmentDeleteTemplate As Integer

            ''' <summary>
            ''' Template da tarefa para agendamento de alerta no serviço
            ''' </summary>
            Public Property AppointmentAlertTemplate As Integer

            ''' <summary>
            '''  Indica a conta que vai ser utilizada no envio da notificação.
            ''' </summary>
            ''' <remarks>
            ''' <example>
            ''' <para>-1: primeira conta disponivel</para>
            ''' <para>Qualquer outro numero: Identificador (ID) da conta. (WNotifAccount.id)</para>
            ''' </example>
            ''' </remarks>
            Public Property AppointmentNotifyAccount As Integer

            ''' <summary>
            ''' Determina se quando é criada uma marcação, ou uma alteração ou uma remoção vai ser criado um email a notificar.
            ''' </summary>
            Public Property AppointmentNotify As enumNotify
                Get
                    ' "N" means No and "P" means Question. Anything else, including "S", Nothing
                    ' or the -1 default, reads as Yes, so notifying is the fallback.
                    Select Case AptNotif
                        Case "N"
                            Return enumNotify.No
                        Case "P"
                            Return enumNotify.Question
                        Case Else
                            Return enumNotify.Yes
                    End Select
                End Get
                Set(ByVal value As enumNotify)
                    ' Writes back the same letters the getter reads, with "S" for Yes; a value
                    ' outside the enum leaves AptNotif unchanged.
                    Select Case value
                        Case enumNotify.No
                            AptNotif = "N"
                        Case enumNotify.Yes
                            AptNotif = "S"
                        Case enumNotify.Question
                            AptNotif = "P"
                    End Select
                End Set
            End Property

            ''' <summary>
            ''' Values start at 1, so the enum's default of 0 is not a named member.
            ''' </summary>
            Public Enum enumNotify
                [No] = 1
                [Yes] = 2
                [Question] = 3
            End Enum

        End Class
        Public Class AzureCloud
            Public Property AccountName As String
            Public Property AccountSharedKey As String
            Public Property ContainerName As String
        End Class
        Public Class Equipamentos
            ''' <summary>
            ''' Declared as a public field rather than a property, unlike the other section members.
            ''' </summary>
            Public FiltroDataDefault As String
        End Class
        Public Class GeraAmostras
            Public Property DHColheita As String
            Public Property DHEntrada As String
        End Class
        ''' <summary>
        ''' Global section, filled by GetConfiguration mostly from module Global, with a few members
        ''' taken from AreaPrivada and Geral.
        ''' </summary>
        Public Class _Global
            ''' <summary>
            ''' The stored value is converted to Boolean on assignment. When the row is missing, the
            ''' default is whether a debugger is attached.
            ''' </summary>
            Public Property InDebugMode As Boolean

            ''' <summary>
            ''' -1 when no row exists, taken from GetDefaultValue.
            ''' </summary>
            Public Property MaxFilesEmailAttachment As Integer
            Public Property AppMode As String
            Public Property AtualizaDataPrevOrigGeraRC As String
            Public Property AUTHTYPE As String
            Public Property DefaultProvider As String
            Public Property EmailAccountID As String
            Public Property ModoEnvioEmails As String

            Public Enum enumConnStringType
                SqlClient = 1
                SqlOleDB = 2
            End Enum

            ''' <summary>
            ''' Holds either the configured OfficeConnectionString or, when that is blank, the
            ''' connection string that GetConfiguration was called with.
            ''' </summary>
            Friend Property _OfficeConnectionString As String

            ''' <summary>
            ''' For SqlClient, and for any unlisted type, returns the stored string with a trailing
            ''' semicolon ensured, so "Server=a;Database=b" becomes "Server=a;Database=b;". For
            ''' SqlOleDB, the string is reparsed with OleDbConnectionStringBuilder, Provider is set
            ''' to SQLOLEDB.1, and security info is persisted so the password survives opening; the
            ''' trailing semicolon is then ensured as well.
            ''' </summary>
            Public ReadOnly Property OfficeConnectionString(Optional connType As enumConnStringType = enumConnStringType.SqlClient) As String
                Get
                    Dim retorno As String
                    Select Case connType
                        Case enumConnStringType.SqlClient
                            retorno = IIf(_OfficeConnectionString.EndsWith(";"), _OfficeConnectionString, _OfficeConnectionString & ";")
                        Case enumConnStringType.SqlOleDB
                            Dim oleCSB As New OleDb.OleDbConnectionStringBuilder(_OfficeConnectionString) With {.Provider = "SQLOLEDB.1",
                                                                                                                .PersistSecurityInfo = True}
                            retorno = IIf(oleCSB.ConnectionString.EndsWith(";"), oleCSB.ConnectionString, oleCSB.ConnectionString & ";")
                        Case Else
                            retorno = IIf(_OfficeConnectionString.EndsWith(";"), _OfficeConnectionString, _OfficeConnectionString & ";")
                    End Select
                    Return retorno
                End Get
            End Property

            Public Property PROXY_AUTODETECT As String
            Public Property PROXY_DOMAIN As String
            Public Property PROXY_ENABLE As String
            Public Property PROXY_IP As String
            Public Property PROXY_PASSW As String
            Public Property PROXY_PORT As String
            Public Property PROXY_USER As String
            Public Property PROXY_WEBPROXY As String
            Public Property TempoNrAmarelo As String
            Public Property TempoNrVermelho As String
            Public Property TipoTempoAlertaAmostra As String

            Public Property WSEnvioEmail As String
            Public Property PathAjudaRemota As String
            Public Property PathSuporteTecnico As String
            ''' <summary>
            ''' These stay 0 unless set; GetConfiguration converts the stored text with
            ''' BUtils.ACInt.
            ''' </summary>
            Public Property NotificationTemplateTemplateId As Integer = 0
            Public Property NotificationItemTemplateId As Integer = 0
            Public Property NotificationTemplateId As Integer = 0

            Public Property FontCamposRichText As String
            Public Property TamanhoFontCamposRichText As Integer = 0

            ''' <summary>
            ''' Nullable, so that GetConfiguration, which fills them through BUtils.ACIntNullable,
            ''' can leave them without a value instead of forcing 0.
            ''' </summary>
            Public Property NrRegistosGrelhas As Nullable(Of Integer)
            Public Property NrRegistosGrelhasComFiltros As Nullable(Of Integer)
        End Class
        Public Class IntroducaoResultados
            Public Property CalculaUrgenciaAmostra As String
            Public Property Pergunta_AlteraNormaQualidade As String
            Public Property Pergunta_AlteraResultTrat As String
            Public Property PrioridadeFormulasCQ As String
            Public Property RegEquipProd As String

            Public Property AutoRegEquipProd As String

            Public Property ValidaAtributosObrigatorios As String

            ''' <summary>
            ''' Raw value written by GetConfiguration without validation, and read through SaveMode,
            ''' which normalises it.
            ''' </summary>
            Friend Property _SaveMode As enumSaveMode

            Public Property SaveMode As enumSaveMode
                Get
                    ' Only 1, 2 and 3 are returned as stored. Anything else, including the 0
                    ' produced by a missing row, becomes Save_And_Insert.
                    Select Case _SaveMode
                        Case enumSaveMode.Save_And_Entry, enumSaveMode.Save_And_Insert, enumSaveMode.Save_And_Load
                            Return _SaveMode
                        Case Else
                            Return enumSaveMode.Save_And_Insert
                    End Select

                End Get
                Set(v As enumSaveMode)
                    ' The setter applies the same rule, so a value outside the enum is stored as
                    ' Save_And_Insert.
                    Select Case v
                        Case enumSaveMode.Save_And_Entry, enumSaveMode.Save_And_Insert, enumSaveMode.Save_And_Load
                            _SaveMode = v
                        Case Else
                            _SaveMode = enumSaveMode.Save_And_Insert
                    End Select
                End Set
            End Property

        End Class
        Public Class KnowledgeBoard
            Public Property OnlyCollaboratorsWithProfile As String
        End Class

        Public Class ListasTrabalho

            Public Property DistribuiInaptos As String

            Public Property ExecDuplicadoValidacao As String

            Public Property SepararPor As String

            Public Property DistribuirMetodos As String

            ''' <summary>
            ''' Raw letter written by GetConfiguration, and read only through
            ''' DistribuiPorRececionar.
            ''' </summary>
            Friend _DistribuiPorRececionar As String

            Public Property DistribuiPorRececionar As Boolean
                Get
                    ' The comparison is case-insensitive, so "S" or "s" gives True. Nothing is
                    ' treated as empty text and, like any other value, gives False.
                    Select Case If(_DistribuiPorRececionar, String.Empty).ToUpper
                        Case "S"
                            Return True
                        Case Else
                            Return False
                    End Select
                End Get
                Set(ByVal value As Boolean)
                    ' Always stores an upper-case letter, "S" or "N".
                    If value Then
                        _DistribuiPorRececionar = "S"
                    Else
                        _DistribuiPorRececionar = "N"
                    End If
                End Set
            End Property

        End Class
        Public Class ImpBoletins
            ''' <summary>
            ''' The empty-string initializer holds only for instances built elsewhere.
            ''' GetConfiguration assigns the lookup result, which is Nothing when the row is
            ''' missing.
            ''' </summary>
            Public Property NotasObservacoes As String = String.Empty
        End Class

        Public Class Orcamentos

            Public Property PermiteCasasDecQtd As String
        End Class

        Public Class RelatoriosColheita

            Public Property Abre_DadosUtente_Auto As String
            Public Property BaseTabelaPrecos As String

            Public Property GruposCARC_Default As String

            Public Property SelecionaMetodos As String
        End Class

        Public Class GeraRelColheita

            Public Property GeraComDataColheita As String
        End Class

        Public Class RelEnsaio

            Public Property Alerta_DiferentesTiposAmostra As String
            Public Property Alerta_ParametrosPrimariosPIR As String
            Public Property AllowMultipleClients As String

            Public Property InterfaceRules As String
            Public Property LockResponsavel As String

            Public Property Obriga_Val_ResumoParam As String

            Public Property Pass_Val_ResumoParam As String
        End Class

        Public Class ProgExecucao
            Public Property FinalizadoFinalizado As String
            Public Property PrevistoPendente As String
            Public Property ProgressoAnulado As String
            Public Property ProgressoExecucao As String
            Public Property ProgressoFinalizado As String
            Public Property ProgressoInscricao As String
            Public Property CalendarizacaoAlterada As String
            Public Property AlertRegistration As String
            Public Property AlertSendResults As String
        End Class

        Public Class Formacao
            Public Property FormacaoRegistada As String
            Public Property FormacaoAnulada As String
            Public Property FormacaoEfetuada As String
        End Class
        Public Class TiposColheitas

            Public Property ActProgramacoes As String
        End Class

        Public Class ValidacaoResultados

            Public Property FiltroUnidadeLab As String
        End Class
        Public Class Docs
            ''' <summary>
            '''  0	Definido na Centro de Operações
            ''' 'P'	Proprio
            ''' </summary>
            Public Property DefaultCOPE As String
        End Class

        Public Class Portals

            ''' <summary> Determina o handler da Autenticação ativa para o portal. </summary>
            '''<remarks>
            ''' <para>Actualmente, os assemblies suportados são: </para> 
            ''' <para>  Lanletia.Portal.Libraries</para>
            ''' <para>  Lanletia.GalveTor.Portal.Libraries</para>
            ''' <para>Actualmente, tambem uma fusão de Classes:</para> 
            ''' <para>  Lanletia.Portal.Libraries.Classes.Authentication</para>
            ''' </remarks>
            ''' <value>string_Nome_da_Assembly\string_Nome_da_Classe</value>
            Public Property Authentication_Assembly As String

            ''' <summary> Permite alterar as regras de autenticação do Portal.</summary>
            ''' <remarks>A classe a que se refere deve implementar os interfaces em Lanletia.Shared.Libraries.Interfaces.DataServices.IAuthenticationServices</remarks>
            Public Property Authentication_Class As String

            ''' <summary> Permite a ocultação de login manual no portal. </summary>
            Public Property Authentication_AllowLogin As Boolean
            ''' <summary> Permite ativar login delegado por Autenticação externa (OAuthFlows - AzureAD) original do provider default </summary>
            Public Property Authentication_AllowOAuth As Boolean

            ''' <summary> Link de redireccionamento para a Autenticação externa. Usual para a conexão AzureAD por exemplo.</summary>
            Public Property Authentication_OAuthLinkURL As String

            ''' <summary> Label do Link </summary>
            Public Property Authentication_OAuthLinkText As String

            ''' <summary> Informação adicional para ser visualizada on mouse over (title) </summary>
            Public Property Authentication_OAuthLinkInfo As String
        End Class
        Public Class GDPR
            ''' <summary> Pasta temporária de JSONs de descarregamento de dados </summary>
            Public Property Folder As String

        End Class

        ''' <summary>
        ''' SaveMode accepts only these three values and maps everything else to Save_And_Insert.
        ''' </summary>
        Public Enum enumSaveMode
            Save_And_Entry = 1
            Save_And_Insert = 2
            Save_And_Load = 3
        End Enum

    End Class

    ''' <summary>
    ''' The defaults match the single-argument overloads: read-only rows are shown, no detail table
    ''' is loaded, and Modulos is left as Nothing, meaning no module restriction.
    ''' </summary>
    Public Class Filter
        Public Property MostraConfiguracoesAdmin As Boolean = True
        Public Property CarregaDetalhes As Boolean = False
        ''' <summary> ID do Módulo (AMS_Moludos.ModuloID) </summary>
        Public Property Modulos As List(Of Integer)
    End Class

    ''' <summary>
    ''' Application identity, built only by GetApplication through the Friend constructor from a row
    ''' with AppName, AppKey, VersionDirectory and DataBaseVersion columns.
    ''' </summary>
    Public Class Application

        ''' <summary>
        ''' Display prefixes; the constructor picks one according to AppType and prepends it to the
        ''' company name read from the row.
        ''' </summary>
        Private Const APP_NAME_QUAVATIA As String = "QuavaTia Powered by Lanletia®"
        Private Const APP_NAME_LABWAY_LIMS As String = "QuavaTia Powered by LabWay-LIMS®"
        Private Const APP_NAME_LABWAY_AQUA As String = "QuavaTia Powered by LabWay-Aqua®"
        Private Const APP_NAME_GALVETOR As String = "GalveTor® Powered by Lanletia®"
        Private Const APP_NAME_ART As String = "QuavaTia Powered by LabWay-LIMS® ART"
        Private Const APP_NAME_DONOR As String = "QuavaTia Powered by LabWay-LIMS® Donor"
        Private Const APP_NAME_APAT As String = "QuavaTia Powered by LabWay-LIMS® APAT (ZenviFen)"
        Private Const APP_NAME_EvreDexEssentials As String = "EvreDex Essentials Powered by Lanletia®"
        Private Const APP_NAME_EvreDexStandard As String = "EvreDex Standard Powered by Lanletia®"
        Private Const APP_NAME_EvreDexPremium As String = "EvreDex Premium Powered by Lanletia®"

        ''' <summary>
        ''' Numeric AppKey values 1 to 10 map directly onto these members; 0 marks a key that was
        ''' neither empty nor within that range.
        ''' </summary>
        Public Enum enumAppType
            None = 0
            QuavaTia = 1
            LabWay_LIMS = 2
            LabWay_Aqua = 3
            GalveTor = 4
            LabWay_LIMS_ART = 5
            LabWay_LIMS_Donor = 6
            LabWay_LIMS_APAT_ZenviFen = 7
            EvreDexEssentials = 8
            EvreDexStandard = 9
            EvreDexPremium = 10
        End Enum

        ''' <summary>
        ''' The first four members reuse enumAppType values, but the last one is 5, which as a
        ''' number equals an unrelated enumAppType member. Use GlobalAppType rather than casting
        ''' between the two enums by value.
        ''' </summary>
        Public Enum enumGlobalAppType
            QuavaTia = enumAppType.QuavaTia
            LabWay_LIMS = enumAppType.LabWay_LIMS
            LabWay_Aqua = enumAppType.LabWay_Aqua
            GalveTor = enumAppType.GalveTor
            EvreDex = 5
        End Enum

        Public Property AppType As enumAppType

        ''' <summary>
        ''' Groups the detailed types into global types. 4 keeps its own global type; 2, 5, 6 and 7
        ''' map to global 2; 3 maps to global 3; 8, 9 and 10 map to 5. Everything else, including 1
        ''' and None, maps to global 1.
        ''' </summary>
        Public ReadOnly Property GlobalAppType As enumGlobalAppType
            Get
                Select Case AppType
                    Case enumAppType.GalveTor
                        Return enumGlobalAppType.GalveTor
                    Case enumAppType.LabWay_LIMS, enumAppType.LabWay_LIMS_ART, enumAppType.LabWay_LIMS_Donor, enumAppType.LabWay_LIMS_APAT_ZenviFen
                        Return enumGlobalAppType.LabWay_LIMS
                    Case enumAppType.LabWay_Aqua
                        Return enumGlobalAppType.LabWay_Aqua
                    Case enumAppType.EvreDexEssentials, enumAppType.EvreDexStandard, enumAppType.EvreDexPremium
                        Return enumGlobalAppType.EvreDex
                    Case Else
                        Return enumGlobalAppType.QuavaTia
                End Select
            End Get
        End Property

        Public Property AppName As String

        Public Property VersionDirectory As String

        Public Property DataBaseVersion As String

        Friend Sub New(ByVal row As DataRow)
            VersionDirectory = Nothing
            DataBaseVersion = Nothing
            ' AppKey decides AppType: numeric text within 1 to 10 is used directly, empty text
            ' becomes 1, and anything else becomes None.
            If IsNumeric(BUtils.ACStr(row("AppKey"))) AndAlso BUtils.ACInt(row("AppKey")) >= enumAppType.QuavaTia AndAlso BUtils.ACInt(row("AppKey")) <= enumAppType.EvreDexPremium Then
                AppType = BUtils.ACInt(row("AppKey"))
            ElseIf String.IsNullOrEmpty(BUtils.ACStr(row("AppKey"))) Then
                AppType = enumAppType.QuavaTia
            Else
                AppType = enumAppType.None
            End If
            ' For a known type the matching constant becomes the prefix. For None, the raw AppKey
            ' text is used instead, so AppKey "X9" with company name N gives AppName "X9 - N".
            Dim lcAppName As String = Nothing
            Select Case AppType
                Case enumAppType.QuavaTia
                    lcAppName = APP_NAME_QUAVATIA
                Case enumAppType.LabWay_Aqua
                    lcAppName = APP_NAME_LABWAY_AQUA
                Case enumAppType.LabWay_LIMS
                    lcAppName = APP_NAME_LABWAY_LIMS
                Case enumAppType.GalveTor
                    lcAppName = APP_NAME_GALVETOR
                Case enumAppType.LabWay_LIMS_ART
                    lcAppName = APP_NAME_ART
                Case enumAppType.LabWay_LIMS_Donor
                    lcAppName = APP_NAME_DONOR
                Case enumAppType.LabWay_LIMS_APAT_ZenviFen
                    lcAppName = APP_NAME_APAT
                Case enumAppType.EvreDexEssentials
                    lcAppName = APP_NAME_EvreDexEssentials
                Case enumAppType.EvreDexStandard
                    lcAppName = APP_NAME_EvreDexStandard
                Case enumAppType.EvreDexPremium
                    lcAppName = APP_NAME_EvreDexPremium
                Case Else
                    lcAppName = BUtils.ACStr(row("AppKey"))
            End Select
            AppName = String.Format("{0} - {1}", lcAppName, BUtils.ACStr(row("AppName")))
            VersionDirectory = BUtils.ACStr(row("VersionDirectory"))
            DataBaseVersion = BUtils.ACStr(row("DataBaseVersion"))
        End Sub

    End Class

    ''' <summary>
    ''' Carries a module/key pair into GetValoresChaves, where Valor is ignored, and back out with
    ''' Valor filled from the user row or the global row.
    ''' </summary>
    Public Class ParModuloChave
        Public Property Modulo As String = Nothing
        Public Property Chave As String = Nothing
        Public Property Valor As String = Nothing
    End Class

End Class
