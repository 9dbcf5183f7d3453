// Stand-in for the Okta and Azure AD sign-in clients (Lanletia.QuavaTia.AutenticacaoExterna; the providers' services can't be
// had here). The provider's sign-in page is a small dialog asking for user name and password, checked against the same directory
// file as the Active Directory stand-in (stubs/DirectoryServices: the tab-separated file named by LANLETIA_DIRECTORY, else
// directory.tsv in the current folder; domain, account, password, display name, e-mail, groups). The user name is the account or
// the e-mail. A cancelled or refused sign-in gives a BError with an error; a good one gives the BError whose ID the callers read.
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using Lanletia.GalveTor.Shared.Libraries;

namespace Lanletia.QuavaTia.AutenticacaoExterna
{
    /// <summary>Okta sign-in: the BError's ID is the account signed in.</summary>
    public class AutenticacaoOktaServico
    {
        readonly string authority;

        public AutenticacaoOktaServico(string authority, string clientId, string scope, string redirectUri, string clientSecret)
        {
            this.authority = authority;
        }

        public Task<BError> AutenticaOktaAsync() => Task.FromResult(PaginaSignIn.Autentica("Okta - " + authority, conta => conta[1]));
    }

    /// <summary>Azure AD sign-in: the BError's ID is "e-mail;display name" of the account signed in.</summary>
    public class AutenticacaoAzureADServico
    {
        readonly string tenantId;

        public AutenticacaoAzureADServico(string clientId, string tenantId, string redirectUri)
        {
            this.tenantId = tenantId;
        }

        public Task<BError> AutenticaAzureADAsync() =>
            Task.FromResult(PaginaSignIn.Autentica("Azure AD - " + tenantId, conta => Campo(conta, 4) + ";" + Campo(conta, 3)));

        static string Campo(string[] conta, int i) => conta.Length > i ? conta[i] : "";
    }

    static class PaginaSignIn
    {
        internal static BError Autentica(string titulo, Func<string[], string> id)
        {
            var resultado = new BError();
            string utilizador, senha;
            if (!Pede(titulo, out utilizador, out senha))
            {
                resultado.SetError("A autenticação foi cancelada.", BError.enumErrorType.Validate);
                return resultado;
            }
            var conta = Contas().FirstOrDefault(c => c.Length >= 3 && c[2] == senha &&
                (string.Equals(c[1], utilizador, StringComparison.OrdinalIgnoreCase) ||
                 (c.Length > 4 && string.Equals(c[4], utilizador, StringComparison.OrdinalIgnoreCase))));
            if (conta == null || senha.Length == 0)
                resultado.SetError("O utilizador ou a palavra-passe não estão corretos.", BError.enumErrorType.Validate);
            else
                resultado.SetID(id(conta));
            return resultado;
        }

        static string[][] Contas()
        {
            var ficheiro = Environment.GetEnvironmentVariable("LANLETIA_DIRECTORY") ?? "directory.tsv";
            return File.Exists(ficheiro) ? File.ReadAllLines(ficheiro).Select(l => l.Split('\t')).ToArray() : new string[0][];
        }

        static bool Pede(string titulo, out string utilizador, out string senha)
        {
            using (var janela = new Form { Text = titulo, FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterScreen,
                                           MaximizeBox = false, MinimizeBox = false, ClientSize = new Size(320, 130) })
            {
                var txtUtilizador = new TextBox { Left = 110, Top = 12, Width = 195 };
                var txtSenha = new TextBox { Left = 110, Top = 44, Width = 195, UseSystemPasswordChar = true };
                var ok = new Button { Text = "OK", Left = 150, Top = 88, DialogResult = DialogResult.OK };
                var cancelar = new Button { Text = "Cancelar", Left = 230, Top = 88, DialogResult = DialogResult.Cancel };
                janela.Controls.AddRange(new Control[] {
                    new Label { Text = "Utilizador", Left = 12, Top = 15, Width = 95 }, txtUtilizador,
                    new Label { Text = "Palavra-passe", Left = 12, Top = 47, Width = 95 }, txtSenha, ok, cancelar });
                janela.AcceptButton = ok;
                janela.CancelButton = cancelar;
                var aceite = janela.ShowDialog() == DialogResult.OK;
                utilizador = txtUtilizador.Text.Trim();
                senha = txtSenha.Text;
                return aceite;
            }
        }
    }
}
