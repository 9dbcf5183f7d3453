''' <summary>Audit log of part 003 (AuditLog, AuditLogServico), through the SQL Server stand-in.</summary>
Public Class AuditLogTests

    ''' <summary>Snapshot of a Sector row as XML, built from the row's columns (the configured Query gets them as parameters).</summary>
    Private Const Consulta As String = "select '<Sector><Registo><NodeKey>' + cast(@Id as varchar(10)) + '</NodeKey><Descr>' + @Descr + '</Descr></Registo></Sector>'"

    ''' <summary>
    ''' Saves the T6Audit/Sector configuration under 1 and reads it back, so every test works with
    ''' the stored version and not the object it built. The assert message joins the exception
    ''' texts, so a failed save shows why it failed. With AskMandatory the reason is required, and
    ''' DetailedChanges asks for per-field changes.
    ''' </summary>
    Private Shared Function Configuracao() As AuditLog.Configuration
        Dim config As New AuditLog.Configuration With {.ModuleName = "T6Audit", .ModuleEntry = "Sector", .Description = "Sectores", .TableName = "Sector",
            .Query = Consulta, .ReasonInput = AuditLog.Configuration.enumReasonInput.AskMandatory, .DetailedChanges = True}
        Dim gravada = AuditLog.SetConfiguration(Conexao, 1, config)
        Assert.True(gravada.HasNoErrors, String.Join(" ", gravada.Excecoes.Select(Function(x) x.ToString())))
        Return AuditLog.GetConfiguration(Conexao, 1, "T6Audit", "Sector")
    End Function

    Private Shared Function Chaves(id As Integer) As List(Of AuditLog.Configuration.Key)
        Executa("delete from AuditLog where Keys=@p0; delete from Sector where Id=@p1; insert into Sector (Id, Descr) values (@p1, 'Antes')", $"[Id:{id}]", id)
        Return New List(Of AuditLog.Configuration.Key) From {New AuditLog.Configuration.Key("Id", id, GetType(Integer))}
    End Function

    ''' <summary>
    ''' The command must be given the transaction: SqlClient refuses to run a command on a
    ''' connection that has a pending local transaction unless the command is enlisted in it.
    ''' </summary>
    Private Shared Sub Altera(tran As SqlTransaction, id As Integer)
        Using cmd As New SqlCommand("update Sector set Descr='Depois' where Id=@Id", tran.Connection, tran)
            cmd.Parameters.AddWithValue("@Id", id)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub Change_AuditedInTheTransaction_ReadBackWithItsOldAndNewValue()
        Dim config = Configuracao()
        ' Change needs a reason here because the configuration's ReasonInput is AskMandatory.
        Assert.True(AuditLog.IsAuditReasonMandatory(AuditLog.Audit.enumOperation.Change, config))
        Dim chave = Chaves(6101)
        Using cn As New SqlConnection(Conexao)
            cn.Open()
            Dim tran = cn.BeginTransaction()
            Dim servico As New AuditLogServico(tran, 1, chave, "T6Audit", "Sector")
            ' The pre-audit has to run before Altera, so the snapshot still holds 'Antes'. The
            ' post-audit at the next step then sees 'Depois'.
            servico.SetPreAuditoria(AuditLog.Audit.enumOperation.Change)
            Altera(tran, 6101)
            Assert.True(servico.SetPosAuditoria(New AuditoriaDetalhe("Correção do nome", AuditLog.Audit.enumMode.Manual)).HasNoErrors)
            tran.Commit()
        End Using

        ' ReasonFilter "nome" matches part of the reason "Correção do nome". Together with the
        ' module and the key, it selects exactly this audit.
        Dim audit = AuditLog.GetAudits(Conexao, 1, New AuditLog.Audit.Filter With {.ModuleName = "T6Audit", .Keys = chave, .ReasonFilter = "nome"}).Single()
        Assert.Equal("Correção do nome", audit.Reason)
        Dim mudanca = AuditLog.AuditChanges.GetAuditChanges({audit}.ToList()).Single()
        ' DetailedChanges yields one change row for the only column that differs: Descr, from
        ' 'Antes' to 'Depois'.
        Assert.Equal({"Descr", "Antes", "Depois"}, {mudanca.Field, mudanca.Pre, mudanca.Post})
        Assert.Equal("Depois", CStr(Executa("select Post from AuditLogChanges where AuditLogId=@p0 and Field='Descr'", audit.Id)))
    End Sub

    <Fact>
    Public Sub PreAndPosAudit_ByIdInOneTransaction_WriteOneRow()
        Dim config = Configuracao()
        Dim chave = Chaves(6102)
        Dim id As Integer
        Using cn As New SqlConnection(Conexao)
            cn.Open()
            Dim tran = cn.BeginTransaction()
            ' SetPreAudit opens the audit row inside the transaction. GetID on its result gives
            ' that row's id, which the post-audit then completes.
            Dim pre = AuditLog.SetPreAudit(tran, 1, config, New AuditLog.Audit With {.Operation = AuditLog.Audit.enumOperation.Change, .Keys = chave, .Reason = "Revisão"})
            id = CInt(pre.GetID())
            Altera(tran, 6102)
            ' Passing the id makes the post-audit complete the same row, so the key ends with one
            ' audit row and not two.
            Assert.True(AuditLog.SetPosAudit(tran, 1, AuditLog.Audit.enumOperation.Change, config, id).HasNoErrors)
            tran.Commit()
        End Using

        Assert.Equal(1, CInt(Executa("select count(1) from AuditLog where Keys='[Id:6102]'")))
        Dim audit = AuditLog.GetAudit(Conexao, 1, id)
        ' PreData and PosData are the XML snapshots from Consulta, taken before and after the
        ' update.
        Assert.Contains("Antes", audit.PreData)
        Assert.Contains("Depois", audit.PosData)
        ' Deleted once; deleting it again matches no row, which is still a success.
        Assert.True(AuditLog.DeleteAudit(Conexao, 1, id).HasNoErrors)
        Assert.True(AuditLog.DeleteAudit(Conexao, 1, id).HasNoErrors)
        ' Once the row is deleted, GetAudit returns Nothing and does not fail.
        Assert.Null(AuditLog.GetAudit(Conexao, 1, id))
    End Sub

    <Fact>
    Public Sub MandatoryReasonLeftEmpty_NothingIsRecorded()
        Dim chave = Chaves(6103)
        Using cn As New SqlConnection(Conexao)
            cn.Open()
            Dim tran = cn.BeginTransaction()
            Dim servico As New AuditLogServico(tran, 1, chave, Configuracao())
            servico.SetPreAuditoria(AuditLog.Audit.enumOperation.Change)
            Altera(tran, 6103)
            ' An empty reason for a mandatory-reason Change is refused, and the error text names
            ' "motivo".
            Dim resultado = servico.SetPosAuditoria(New AuditoriaDetalhe("", AuditLog.Audit.enumMode.Manual))
            Assert.Contains("motivo", resultado.GetErrorsAsString())
            tran.Rollback()
        End Using
        ' After the rollback, the key has no audit row.
        Assert.Equal(0, CInt(Executa("select count(1) from AuditLog where Keys='[Id:6103]'")))
    End Sub

End Class
