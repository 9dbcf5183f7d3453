' Stand-in for an SMTP server, used by the notification tests: listens on 127.0.0.1 (a free port), answers the
' commands of one conversation at a time and keeps the DATA of each message it is given.
Public Class SmtpStandIn
    Implements IDisposable

    ''' <summary>
    ''' Port 0 lets the system pick a free port, which the constructor reads back into Porta after
    ''' Start.
    ''' </summary>
    Private ReadOnly Escuta As New TcpListener(IPAddress.Loopback, 0)
    ''' <summary>
    ''' Filled on the serving thread and read by the tests; each addition is made under a lock on
    ''' the list itself.
    ''' </summary>
    Public ReadOnly Property Mensagens As New List(Of String)
    Public ReadOnly Property Porta As Integer

    Public Sub New()
        Escuta.Start()
        Porta = CType(Escuta.LocalEndpoint, IPEndPoint).Port
        Dim servico As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        servico.Start()
    End Sub

    Private Sub Serve()
        Try
            Do
                ' One client at a time: the next accept waits until this conversation ends with
                ' QUIT or the client closes the stream.
                Using cliente = Escuta.AcceptTcpClient(), canal = cliente.GetStream(),
                      leitor As New IO.StreamReader(canal, Encoding.ASCII),
                      escritor As New IO.StreamWriter(canal, Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
                    escritor.WriteLine("220 localhost SMTP")
                    Dim linha = leitor.ReadLine()
                    While linha IsNot Nothing
                        ' Only the command word matters. DATA and QUIT get their own replies, and
                        ' every other command (EHLO, MAIL FROM, RCPT TO and so on) gets 250 OK.
                        Select Case linha.Split(" "c)(0).ToUpperInvariant()
                            Case "DATA"
                                escritor.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                                Dim dados As New StringBuilder
                                Dim l = leitor.ReadLine()
                                ' Data lines are read until a lone '.'. A line starting with '..'
                                ' loses its first dot, undoing SMTP's dot-stuffing.
                                While l IsNot Nothing AndAlso l <> "."
                                    dados.AppendLine(If(l.StartsWith(".."), l.Substring(1), l))
                                    l = leitor.ReadLine()
                                End While
                                SyncLock Mensagens
                                    Mensagens.Add(dados.ToString())
                                End SyncLock
                                escritor.WriteLine("250 OK queued")
                            Case "QUIT"
                                escritor.WriteLine("221 Bye")
                                Exit While
                            Case Else
                                escritor.WriteLine("250 OK")
                        End Select
                        linha = leitor.ReadLine()
                    End While
                End Using
            Loop
        Catch ex As Exception
            ' The listener was stopped.
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the listener makes the blocked AcceptTcpClient throw, which ends the serving
        ' loop through its Catch.
        Escuta.Stop()
    End Sub

End Class
