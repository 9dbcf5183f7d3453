/*
 * Holds a language's text together with its RTF form and exposes both through
 * IDescricaoRtfColunaGrelha. SetText converts plain text to RTF with the DevExpress rich-edit
 * server, while the static Translate calls the Microsoft Translator HTTP service and reads the
 * translated string from its XML reply.
 */
using System;
using System.IO;
using System.Net;
using System.Xml;

using Lanletia.Shared.Libraries.Interfaces;
using Lanletia.GalveTor.Shared.Libraries;
using DevExpress.XtraRichEdit;

namespace Lanletia.QuavaTia.Dictionary.Libraries
{
    public class Translation : IDescricaoRtfColunaGrelha
    {
        public Language Language { get; set; }

        public string Text { get; set; }

        public string RTF { get; set; }

        public Translation() { }

        public Translation(Language language)
        {
            Language = language;
            Text = String.Empty;
            RTF = String.Empty;
        }

        public void SetText(string text)
        {

            Text = text;
            // The server is disposed as soon as RtfText is read, so each call builds a fresh one.
            using (RichEditDocumentServer server = new RichEditDocumentServer())
            {
                server.Text = text;
                RTF = server.RtfText;
            }
        }

        public static string Translate(string fromLang, string toLang, string toBeTranslated)
        {
            try
            {
                string AzureAppId = "YOUR_AZURE_APP_ID";
                // Only the text is URL-escaped, with null sent as empty; the language codes are
                // appended as given.
                string url = "http://api.microsofttranslator.com/v2/Http.svc/Translate?appId=" + AzureAppId + "&text=" + Uri.EscapeDataString(toBeTranslated ?? string.Empty) + "&from=" + fromLang + "&to=" + toLang;
                WebRequest translationWebRequest = WebRequest.Create(url);
                string result;
                using (WebResponse response = translationWebRequest.GetResponse())
                using (Stream stream = response.GetResponseStream())
                using (StreamReader translatedStream = new StreamReader(stream))
                    result = translatedStream.ReadToEnd();

                XmlDocument xmldoc = new XmlDocument();
                // A null resolver keeps the parser from fetching external resources named in the
                // reply.
                xmldoc.XmlResolver = null;
                xmldoc.LoadXml(result);

                // The translation is read as the first child of the document's first node; a node
                // with no child gives an empty string.
                if (xmldoc.ChildNodes[0].FirstChild != null)
                    return xmldoc.ChildNodes[0].FirstChild.Value;
                else
                    return string.Empty;
            }
            catch (Exception ex)
            {
                // Any failure, from the network call to XML parsing, is logged and reported as an
                // empty string, the same as an empty result.
                ex.LogSystemError();

                return string.Empty;
            }
        }

        #region IDescricaoRtfColunaGrelha

        /// <summary>
        /// The field name is ignored: each accessor reads or writes the single RTF or Text value,
        /// and updating one leaves the other unchanged.
        /// </summary>
        public void AtualizaCampoRtf(string nomeCampo, string valor)
        {
            RTF = valor;
        }

        public void AtualizaCampoTxt(string nomeCampo, string valor)
        {
            Text = valor;
        }

        public string GetCampoRtf(string nomeCampo)
        {
            return RTF;
        }

        public string GetCampoTxt(string nomeCampo)
        {
            return Text;
        }

        #endregion

    }
}
