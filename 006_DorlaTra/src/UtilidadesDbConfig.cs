using Lanletia.GalveTor.Shared.Libraries;
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Lanletia.Setup.Comum
{
    /// <summary>
    /// Secures the db.config of the current folder: each connection string not encrypted yet is encrypted
    /// with UtilidadesEncriptacaoDbConfig, which BUtils.GetConnString decrypts.
    /// </summary>
    public static class UtilidadesDbConfig
    {
        /// <summary>
        /// Returns "" when db.config is secured or absent (its absence is reported by the checks that follow),
        /// else a message in the language given (pt, es, otherwise English).
        /// </summary>
        public static string ConfigurarDbConfigNivelSeguranca(string lingua)
        {
            string caminho = Path.Combine(Environment.CurrentDirectory, "db.config");
            if (!File.Exists(caminho))
                return "";
            try
            {
                XDocument config = XDocument.Load(caminho);
                var valores = (config.Root.Element("connectionStrings")?.Elements("add") ?? Enumerable.Empty<XElement>())
                    .Select(a => a.Attribute("connectionString"))
                    .Where(v => v != null && !EstaEncriptado(v.Value))
                    .ToList();
                foreach (XAttribute valor in valores)
                    valor.Value = UtilidadesEncriptacaoDbConfig.Encriptar(valor.Value, UtilidadesEncriptacaoDbConfig.ChaveSecreta);
                if (valores.Count > 0)
                    config.Save(caminho);
                return "";
            }
            catch (Exception ex)
            {
                if (lingua == "pt")
                    return "Não foi possível proteger o ficheiro db.config: " + ex.Message;
                if (lingua == "es")
                    return "No fue posible proteger el archivo db.config: " + ex.Message;
                return "The db.config file could not be secured: " + ex.Message;
            }
        }

        private static bool EstaEncriptado(string valor)
        {
            try
            {
                UtilidadesEncriptacaoDbConfig.Desencriptar(valor, UtilidadesEncriptacaoDbConfig.ChaveSecreta);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
