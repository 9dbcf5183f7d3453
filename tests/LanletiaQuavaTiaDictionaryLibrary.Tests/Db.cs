using System;
using Microsoft.Data.SqlClient;
using Xunit;

// The tests share one database and configuration rows (Dictionary/DictionaryMode), so they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Lanletia.QuavaTia.Dictionary.Libraries.Tests
{
    /// <summary>
    /// The SQL Server stand-in the tests run against, and the rows each test writes for itself.
    /// </summary>
    static class Db
    {
        public static readonly string Porta = Environment.GetEnvironmentVariable("SQLSTUB_PORT") ?? "14330";
        public static readonly string Conexao = "Data Source=127.0.0.1," + Porta + ";Initial Catalog=Lanletia;User ID=sa;Password=sa;Encrypt=False;TrustServerCertificate=True;Persist Security Info=True";

        public static object Executa(string sql, params object[] valores)
        {
            using (var cn = new SqlConnection(Conexao))
            using (var cmd = new SqlCommand(sql, cn))
            {
                for (int i = 0; i < valores.Length; i++)
                    cmd.Parameters.AddWithValue("@p" + i, valores[i] ?? DBNull.Value);
                cn.Open();
                return cmd.ExecuteScalar();
            }
        }

        public static void Configura(string modulo, string chave, string valor)
        {
            Executa("delete from AMS_Configuracoes_Modulo where Modulo=@p0 and Chave=@p1; insert into AMS_Configuracoes_Modulo (Modulo, Chave, Valor) values (@p0, @p1, @p2)", modulo, chave, valor);
        }

        /// <summary>A language code no other test uses, so that each test sees only its own dictionary rows.</summary>
        public static string NovaLingua()
        {
            return "t" + Guid.NewGuid().ToString("N").Substring(0, 8);
        }
    }
}
