' Stand-in for an HTTP service (the SMS providers), used by the notification tests: listens on 127.0.0.1 (a free
' port), also as a proxy (requests then carry the full URL), and answers each GET with the text its handler gives.
Public Class HttpStandIn
    Implements IDisposable

    Private ReadOnly Escuta As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly Resposta As Func(Of Uri, String)
    Public ReadOnly Property Porta As Integer
    ''' <summary>The status of every answer (200 unless set).</summary>
    Public Property Estado As HttpStatusCode = HttpStatusCode.OK

    Public Sub New(resposta As Func(Of Uri, String))
        Me.Resposta = resposta
        Escuta.Start()
        Porta = CType(Escuta.LocalEndpoint, IPEndPoint).Port
        Dim servico As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        servico.Start()
    End Sub

    Private Sub Serve()
        Try
            Do
                Using cliente = Escuta.AcceptTcpClient(), canal = cliente.GetStream(),
                      leitor As New IO.StreamReader(canal, Encoding.ASCII)
                    Dim pedido = leitor.ReadLine().Split(" "c)(1)
                    While leitor.ReadLine() <> ""
                    End While
                    Dim corpo = Encoding.UTF8.GetBytes(Resposta(New Uri(New Uri("http://localhost/"), pedido)))
                    Dim cabecalho = Encoding.ASCII.GetBytes($"HTTP/1.1 {CInt(Estado)} {Estado}{vbCrLf}Content-Type: text/plain; charset=utf-8{vbCrLf}Content-Length: {corpo.Length}{vbCrLf}Connection: close{vbCrLf}{vbCrLf}")
                    canal.Write(cabecalho, 0, cabecalho.Length)
                    canal.Write(corpo, 0, corpo.Length)
                End Using
            Loop
        Catch ex As Exception
            ' The listener was stopped.
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Escuta.Stop()
    End Sub

End Class
