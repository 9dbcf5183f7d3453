/*
 * Tests that securing db.config encrypts each plain connection string in the current folder's
 * db.config, leaves one that is already encrypted as it is, and that BUtils.GetConnString decrypts
 * both back. The constructor moves the process into a new temporary folder, and Dispose moves it
 * back and deletes that folder, so each test starts with no db.config. The second test checks that
 * an absent file gives an empty result and that an unreadable file gives a message in the language
 * passed.
 */
using Lanletia.GalveTor.Shared.Libraries;
using Lanletia.Setup.Comum;
using System;
using System.IO;
using System.Xml.Linq;
using Xunit;

namespace DorlaTra.Tests
{
    // db.config is read from the current folder, so these tests run one at a time in their own folder.
    [Collection("current folder")]
    public class UtilidadesDbConfigTests : IDisposable
    {
        /// <summary>
        /// The working folder before the test, kept so that Dispose can put the process back there.
        /// </summary>
        private readonly string anterior = Environment.CurrentDirectory;
        /// <summary>
        /// A GUID-named folder under the temp path, so each test instance gets its own empty
        /// folder.
        /// </summary>
        private readonly string pasta = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());

        public UtilidadesDbConfigTests()
        {
            Directory.CreateDirectory(pasta);
            // From here on, the relative name "db.config" resolves inside the new folder.
            Environment.CurrentDirectory = pasta;
        }

        public void Dispose()
        {
            Environment.CurrentDirectory = anterior;
            // The recursive delete also removes the db.config that the test wrote.
            Directory.Delete(pasta, true);
        }

        /// <summary>
        /// Returns a connection string's text exactly as stored in the XML, with no decryption, or
        /// null when no add element has that name.
        /// </summary>
        private static string Valor(string nome)
        {
            foreach (var add in XDocument.Load("db.config").Root.Element("connectionStrings").Elements("add"))
                if ((string)add.Attribute("name") == nome)
                    return (string)add.Attribute("connectionString");
            return null;
        }

        [Fact]
        public void SecuresEachConnectionStringOnce_AndGetConnStringReadsThemBack()
        {
            // Encrypted with the key that the securing step uses, so entry B is already protected
            // before the call.
            var jaProtegido = UtilidadesEncriptacaoDbConfig.Encriptar("Data Source=b", UtilidadesEncriptacaoDbConfig.ChaveSecreta);
            File.WriteAllText("db.config", "<configuration><connectionStrings>" +
                "<add name=\"A\" connectionString=\"Data Source=a;Initial Catalog=x\" />" +
                "<add name=\"B\" connectionString=\"" + jaProtegido + "\" />" +
                "</connectionStrings></configuration>");

            // An empty string is the success result.
            Assert.Equal("", UtilidadesDbConfig.ConfigurarDbConfigNivelSeguranca("pt"));

            // No plain "Data Source" text is left anywhere in the file, so entry A was encrypted.
            Assert.DoesNotContain("Data Source", File.ReadAllText("db.config"));
            // B's stored text is unchanged, which shows it was not encrypted a second time.
            Assert.Equal(jaProtegido, Valor("B"));
            Assert.Equal("Data Source=a;Initial Catalog=x", BUtils.GetConnString("A"));
            Assert.Equal("Data Source=b", BUtils.GetConnString("B"));
        }

        [Fact]
        public void MissingDbConfig_IsLeftToTheChecks_AndABrokenOneGivesAMessageInTheLanguage()
        {
            // No db.config has been written in this fresh folder yet, and that case also returns
            // an empty string.
            Assert.Equal("", UtilidadesDbConfig.ConfigurarDbConfigNivelSeguranca("pt"));

            // The XML is never closed, so the file cannot be parsed.
            File.WriteAllText("db.config", "<configuration><connectionStrings>");
            // The message prefix follows the language code given: pt, es or en.
            Assert.StartsWith("Não foi possível proteger o ficheiro db.config", UtilidadesDbConfig.ConfigurarDbConfigNivelSeguranca("pt"));
            Assert.StartsWith("No fue posible proteger el archivo db.config", UtilidadesDbConfig.ConfigurarDbConfigNivelSeguranca("es"));
            Assert.StartsWith("The db.config file could not be secured", UtilidadesDbConfig.ConfigurarDbConfigNivelSeguranca("en"));
        }
    }
}
