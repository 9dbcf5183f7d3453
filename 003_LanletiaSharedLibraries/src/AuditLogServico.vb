''' <summary>
''' Keeps before-and-after audit records of a record's key sets inside a SQL transaction, using an
''' AuditLog configuration. Each constructor ends in the one that takes a list of key lists. That
''' constructor stores the transaction, user and configuration, and creates one AuditLog.Audit per
''' key list in a dictionary. Callers first call SetPreAuditoria to set the operation and capture
''' the prior state through AuditLog.GetPreAudit. They then call SetPosAuditoria to attach reason
''' and mode and write the entry through AuditLog.SetPosAudit. The keyless overloads act on the
''' first key list the dictionary enumerates, and the keyed ones on a matching key list.
''' </summary>
Public Class AuditLogServico

    Private configuracaoAuditoria As AuditLog.Configuration = Nothing
    ''' <summary>
    ''' Set only by the main constructor when keys are present. A Nothing transaction or
    ''' configuration leaves TemAuditoriaAtiva False, so every audit call becomes a no-op.
    ''' </summary>
    Private transacao As Microsoft.Data.SqlClient.SqlTransaction = Nothing
    Private utilizadorId As Integer = 0

    ' Adicionando esse dicionário para controlar as auditorias
    Private dicionarioAuditorias As New Dictionary(Of List(Of AuditLog.Configuration.Key), AuditLog.Audit)

    ''' <summary>
    ''' Declared without a type, so it is Object-typed. It is True only when a transaction, a
    ''' configuration and that configuration's Active flag are all set.
    ''' </summary>
    Public ReadOnly Property TemAuditoriaAtiva
        Get
            Return Not transacao Is Nothing AndAlso Not configuracaoAuditoria Is Nothing AndAlso configuracaoAuditoria.Active
        End Get
    End Property

    Public Sub New(transacao As Microsoft.Data.SqlClient.SqlTransaction, utilizadorId As Integer, chaves As List(Of AuditLog.Configuration.Key), configuracaoAuditoria As AuditLog.Configuration)
        ' Wraps the single key list into a one-element list of key lists, so this instance holds
        ' exactly one audit.
        Me.New(transacao, utilizadorId, {chaves}.ToList, configuracaoAuditoria)
    End Sub

    Public Sub New(transacao As Microsoft.Data.SqlClient.SqlTransaction, utilizadorId As Integer, chaves As List(Of AuditLog.Configuration.Key), nomeConfiguracaoAuditoria As String, parEntradaModuloConfiguracaoAuditoria As String)
        Me.New(transacao, utilizadorId, {chaves}.ToList, nomeConfiguracaoAuditoria, parEntradaModuloConfiguracaoAuditoria)
    End Sub

    Public Sub New(transacao As Microsoft.Data.SqlClient.SqlTransaction, utilizadorId As Integer, chaves As List(Of List(Of AuditLog.Configuration.Key)), nomeConfiguracaoAuditoria As String, parEntradaModuloConfiguracaoAuditoria As String)
        ' Loads the configuration by name and module entry through AuditLog.GetConfiguration on
        ' the same transaction before delegating.
        Me.New(transacao, utilizadorId, chaves, AuditLog.GetConfiguration(transacao, utilizadorId, nomeConfiguracaoAuditoria, parEntradaModuloConfiguracaoAuditoria))
    End Sub

    Public Sub New(transacao As Microsoft.Data.SqlClient.SqlTransaction, utilizadorId As Integer, chaves As List(Of List(Of AuditLog.Configuration.Key)), configuracaoAuditoria As AuditLog.Configuration)
        'inicializando um audit
        If chaves IsNot Nothing AndAlso chaves.Count > 0 Then
            Me.transacao = transacao
            Me.utilizadorId = utilizadorId
            Me.configuracaoAuditoria = configuracaoAuditoria

            For Each chave As List(Of AuditLog.Configuration.Key) In chaves
                ' Keys are list instances compared by reference. Passing the same list twice makes
                ' Add throw, while two distinct lists with equal contents become separate audits.
                ' Each audit is seeded with its own keys.
                dicionarioAuditorias.Add(chave, New AuditLog.Audit)
                dicionarioAuditorias(chave).Keys.AddRange(chave)
            Next
        Else
            ' Reached when chaves is Nothing or empty. A built instance therefore always has at
            ' least one audit, which the Keys(0) lookups below rely on.
            Throw New Lanletia.GalveTor.Shared.Libraries.Exceptions.BErrorException(New Lanletia.GalveTor.Shared.Libraries.BError("Sem chaves definidas."))
        End If
    End Sub

    Public Sub SetPreAuditoria(tipoOperacao As AuditLog.Audit.enumOperation)
        'vamos a operação ao tipo definido de operação
        'aqui podemos adicionar não somente ISnert/ Update / Delete, mas também atividades não relacionadas diretamente
        'com o CRUD (são algumas atividades ligadas a fluxos).
        If TemAuditoriaAtiva AndAlso dicionarioAuditorias.Count > 0 Then
            ' Operation must be set before GetPreAudit, which receives the audit. Its result
            ' replaces the stored entry, so later SetPosAuditoria calls work on the returned
            ' object.
            dicionarioAuditorias(dicionarioAuditorias.Keys(0)).Operation = tipoOperacao
            dicionarioAuditorias(dicionarioAuditorias.Keys(0)) = AuditLog.GetPreAudit(transacao, utilizadorId, configuracaoAuditoria, dicionarioAuditorias(dicionarioAuditorias.Keys(0)))
        End If
    End Sub

    Public Sub SetPreAuditoria(tipoOperacao As AuditLog.Audit.enumOperation, chave As List(Of AuditLog.Configuration.Key))
        'vamos a operação ao tipo definido de operação
        'aqui podemos adicionar não somente ISnert/ Update / Delete, mas também atividades não relacionadas diretamente
        'com o CRUD (são algumas atividades ligadas a fluxos).
        If TemAuditoriaAtiva Then
            ' A key set matches when every one of its keys equals some key in chave on Value,
            ' Name and Type. The first match wins. With no match, nothing is recorded.
            Dim key As List(Of AuditLog.Configuration.Key) = dicionarioAuditorias.Keys.Where(Function(k) k.All(Function(kk) chave.Any(Function(cc) cc.Value = kk.Value AndAlso cc.Name = kk.Name AndAlso cc.Type = kk.Type))).FirstOrDefault
            If key IsNot Nothing Then
                dicionarioAuditorias(key).Operation = tipoOperacao
                dicionarioAuditorias(key) = AuditLog.GetPreAudit(transacao, utilizadorId, configuracaoAuditoria, dicionarioAuditorias(key))
            End If

        End If
    End Sub

    Public Function SetPosAuditoria(auditoriaDetalhe As AuditoriaDetalhe) As Lanletia.GalveTor.Shared.Libraries.BError
        Dim retorno As New Lanletia.GalveTor.Shared.Libraries.BError

        ' Without active auditing the empty BError created above is returned unchanged, so a
        ' skipped audit and a written one can look alike to the caller.
        If TemAuditoriaAtiva AndAlso dicionarioAuditorias(dicionarioAuditorias.Keys(0)) IsNot Nothing Then
            ' A Nothing detail keeps whatever Reason and Mode the audit already carries.
            If auditoriaDetalhe IsNot Nothing Then
                dicionarioAuditorias(dicionarioAuditorias.Keys(0)).Reason = auditoriaDetalhe.Razao
                dicionarioAuditorias(dicionarioAuditorias.Keys(0)).Mode = auditoriaDetalhe.Modo
            End If

            retorno = AuditLog.SetPosAudit(transacao, utilizadorId, configuracaoAuditoria, dicionarioAuditorias(dicionarioAuditorias.Keys(0)))
        End If

        Return retorno
    End Function

    Public Function SetPosAuditoria(auditoriaDetalhe As AuditoriaDetalhe, chave As List(Of AuditLog.Configuration.Key)) As Lanletia.GalveTor.Shared.Libraries.BError
        Dim retorno As New Lanletia.GalveTor.Shared.Libraries.BError

        If TemAuditoriaAtiva Then
            ' Matching is one-way: a stored set {A,B} matches chave {A,B,C}, but a stored {A,B,C}
            ' does not match chave {A,B}. With no match the initial empty BError is returned.
            Dim key As List(Of AuditLog.Configuration.Key) = dicionarioAuditorias.Keys.Where(Function(k) k.All(Function(kk) chave.Any(Function(cc) cc.Value = kk.Value AndAlso cc.Name = kk.Name AndAlso cc.Type = kk.Type))).FirstOrDefault

            If Not key Is Nothing Then
                If auditoriaDetalhe IsNot Nothing Then
                    dicionarioAuditorias(key).Reason = auditoriaDetalhe.Razao
                    dicionarioAuditorias(key).Mode = auditoriaDetalhe.Modo
                End If

                retorno = AuditLog.SetPosAudit(transacao, utilizadorId, configuracaoAuditoria, dicionarioAuditorias(key))
            End If
        End If

        Return retorno
    End Function

End Class
