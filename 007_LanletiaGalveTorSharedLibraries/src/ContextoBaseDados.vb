Imports System
Imports System.Data
Imports Microsoft.Data.SqlClient
Public Class ContextoBaseDados
    Implements IDisposable

    Private ReadOnly Conexao As String
    Private ConexaoSql As SqlConnection = Nothing
    Private _TransacaoSql As SqlTransaction = Nothing

    Public ReadOnly Property TransacaoSql As SqlTransaction
        Get
            Return _TransacaoSql
        End Get
    End Property

    ''' <summary>
    ''' The constructor opens the connection and begins a transaction immediately, so every instance
    ''' holds a live transaction until Grava, Reverte or Dispose is called.
    ''' </summary>
    Sub New(conexao As String)
        Me.Conexao = conexao
        AbreTransacao()
    End Sub

    Private Sub AbreTransacao()
        Dim builder As New SqlConnectionStringBuilder(Me.Conexao)
        builder.PersistSecurityInfo = True
        ConexaoSql = New SqlConnection(builder.ConnectionString)
        ConexaoSql.Open()
        _TransacaoSql = ConexaoSql.BeginTransaction()
    End Sub

    ''' <summary>
    ''' Rolls back but leaves the connection open; Dispose is what closes it afterwards.
    ''' </summary>
    Public Sub Reverte()
        If ExisteTransacaoPendente() Then
            _TransacaoSql.Rollback()
        End If
    End Sub

    ''' <summary>
    ''' Commits and then closes the connection, so a later Dispose finds neither a pending
    ''' transaction nor an open connection and does nothing.
    ''' </summary>
    Public Sub Grava()
        If ExisteTransacaoPendente() Then
            _TransacaoSql.Commit()
            ConexaoSql.Close()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If ExisteTransacaoPendente() Then
            _TransacaoSql.Rollback()
        End If

        If ExisteConexaoAberta() Then
            ConexaoSql.Close()
        End If
    End Sub

    ''' <summary>
    ''' After Commit or Rollback the SqlTransaction's Connection becomes Nothing, so this returns
    ''' False once Grava or Reverte has run.
    ''' </summary>
    Private Function ExisteTransacaoPendente()
        Return _TransacaoSql IsNot Nothing AndAlso _TransacaoSql.Connection IsNot Nothing AndAlso ConexaoSql IsNot Nothing _
            AndAlso ConexaoSql.State <> ConnectionState.Closed
    End Function

    Private Function ExisteConexaoAberta()
        Return ConexaoSql IsNot Nothing AndAlso ConexaoSql.State <> ConnectionState.Closed
    End Function
End Class
