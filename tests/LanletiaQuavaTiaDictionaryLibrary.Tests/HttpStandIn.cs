// Stand-in for the HTTP services 001 calls (the dictionary API, the machine translation API), used by the tests: listens
// on 127.0.0.1 (a free port), also as a proxy (requests then carry the full URL), keeps each request and answers it with
// the status and text its handler gives.
using System;
using System.Collections.Concurrent;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace Lanletia.QuavaTia.Dictionary.Libraries.Tests
{
    /// <summary>
    /// Minimal HTTP/1.1 server on a background thread: one request per connection, answered and
    /// then closed.
    /// </summary>
    class HttpStandIn : IDisposable
    {
        public class Pedido
        {
            public string Metodo;
            public Uri Endereco;
            public NameValueCollection Cabecalhos = new NameValueCollection();
            public string Corpo;
        }

        /// <summary>
        /// Port 0 lets the system choose a free port, which the constructor reads back.
        /// </summary>
        private readonly TcpListener escuta = new TcpListener(IPAddress.Loopback, 0);
        private readonly Func<Pedido, Tuple<int, string>> resposta;
        /// <summary>
        /// A request is added only after its answer is written, so a test taking it sees a finished
        /// exchange.
        /// </summary>
        public readonly BlockingCollection<Pedido> Pedidos = new BlockingCollection<Pedido>();
        public int Porta { get; }

        public HttpStandIn(Func<Pedido, Tuple<int, string>> resposta)
        {
            this.resposta = resposta;
            escuta.Start();
            Porta = ((IPEndPoint)escuta.LocalEndpoint).Port;
            // A background thread does not keep the test process alive.
            new Thread(Serve) { IsBackground = true }.Start();
        }

        private void Serve()
        {
            try
            {
                while (true)
                {
                    using (var cliente = escuta.AcceptTcpClient())
                    using (var canal = cliente.GetStream())
                    {
                        var linha = LeLinha(canal).Split(' ');
                        // Resolving against a base handles both plain paths and the absolute URLs
                        // sent to a proxy, because an absolute target replaces the base.
                        var pedido = new Pedido { Metodo = linha[0], Endereco = new Uri(new Uri("http://localhost/"), linha[1]) };
                        // Header lines are read until the blank line that ends them, split at the
                        // first colon.
                        for (var cabecalho = LeLinha(canal); cabecalho != ""; cabecalho = LeLinha(canal))
                            pedido.Cabecalhos.Add(cabecalho.Substring(0, cabecalho.IndexOf(':')).Trim(), cabecalho.Substring(cabecalho.IndexOf(':') + 1).Trim());
                        // Clients that send "Expect: 100-continue" wait for this reply before
                        // sending the body.
                        if (string.Equals(pedido.Cabecalhos["Expect"], "100-continue", StringComparison.OrdinalIgnoreCase))
                            Escreve(canal, Encoding.ASCII.GetBytes("HTTP/1.1 100 Continue\r\n\r\n"));
                        // The body size comes only from Content-Length, and a missing header means
                        // an empty body.
                        var corpo = new byte[int.Parse(pedido.Cabecalhos["Content-Length"] ?? "0")];
                        // Read can return fewer bytes than asked, so it loops until the buffer is
                        // full.
                        for (int lidos = 0; lidos < corpo.Length;) lidos += canal.Read(corpo, lidos, corpo.Length - lidos);
                        pedido.Corpo = Encoding.UTF8.GetString(corpo);
                        var r = resposta(pedido);
                        var texto = Encoding.UTF8.GetBytes(r.Item2);
                        // The reason phrase is "OK" for 200 and "Error" otherwise; "Connection:
                        // close" tells the client the connection ends here.
                        Escreve(canal, Encoding.ASCII.GetBytes($"HTTP/1.1 {r.Item1} {(r.Item1 == 200 ? "OK" : "Error")}\r\nContent-Type: text/xml; charset=utf-8\r\nContent-Length: {texto.Length}\r\nConnection: close\r\n\r\n"));
                        Escreve(canal, texto);
                        Pedidos.Add(pedido);
                    }
                }
            }
            catch (Exception)
            {
                // The listener was stopped.
            }
        }

        private static string LeLinha(Stream canal)
        {
            var sb = new StringBuilder();
            // Reads one byte at a time up to a line feed or the end of the stream, and drops
            // carriage returns.
            for (int b = canal.ReadByte(); b != -1 && b != '\n'; b = canal.ReadByte())
                if (b != '\r') sb.Append((char)b);
            return sb.ToString();
        }

        private static void Escreve(Stream canal, byte[] dados) => canal.Write(dados, 0, dados.Length);

        /// <summary>
        /// Stopping the listener makes AcceptTcpClient throw, which ends Serve through its catch.
        /// </summary>
        public void Dispose() => escuta.Stop();
    }
}
