/*
 * Tests recording untranslated keys and posting them to the dictionary API, saving descriptions
 * per language, and machine translation with conversion to RTF. HttpStandIn answers the HTTP
 * calls, as the configured endpoint for the dictionary API and as the default web proxy for the
 * translation API. Settings are written to the shared configuration rows, and language rows are
 * added only when they are missing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Web;
using DevExpress.XtraRichEdit;
using Lanletia.QuavaTia.Dictionary.Libraries.Services;
using Lanletia.Shared.Libraries;
using Newtonsoft.Json.Linq;
using Xunit;
using static Lanletia.QuavaTia.Dictionary.Libraries.Tests.Db;

namespace Lanletia.QuavaTia.Dictionary.Libraries.Tests
{
    public class TranslationTests
    {
        [Fact]
        public void UntranslatedKeys_AreRecordedOnce_AndPostedToTheDictionaryApi()
        {
            var lingua = NovaLingua();
            // The new row's ID is max(ID) + 1 over the table, so the table must hold a row already.
            Executa("if not exists (select 1 from Dictionaries) insert into Dictionaries (ID, [Key], Value, CodeLang) values (1, 'Sim', 'Yes', 'en-GB')");
            var chave = new Dictionaries.Dictionary { Key = "Imprimir", CodeLang = lingua, Origem = " Sampling " };
            // The same key is recorded twice; the count below shows that it is stored only once.
            Assert.True(Dictionaries.SetDictionaryWithoutTranslation(Conexao, new List<Dictionaries.Dictionary> { chave }).HasNoErrors);
            Assert.True(Dictionaries.SetDictionaryWithoutTranslation(Conexao, new List<Dictionaries.Dictionary> { chave }).HasNoErrors);
            // An untranslated key is stored with an empty value and Sampling set to 1.
            Assert.Equal(1, Convert.ToInt32(Executa("select count(*) from Dictionaries where CodeLang=@p0 and [Key]='Imprimir' and Value='' and Sampling=1", lingua)));
            // An empty value is not used as a translation, so the key comes back as asked.
            Assert.Equal("Imprimir", new DictionaryStorage(Conexao, null, null, null, lingua, new List<string> { "Imprimir" }, null, false).Translate("Imprimir"));

            // Every request is answered with status 201 and an empty body.
            using (var api = new HttpStandIn(p => Tuple.Create(201, "")))
            {
                Configura("Dictionary", "EndpointAddress", $"http://127.0.0.1:{api.Porta}/api/dictionary");
                Configura("Dictionary", "AuthenticationToken", "Token-8");
                Configura("Dictionary", "PostUntranslatedEntrys", "1");
                Assert.Equal("1", Configurations.GetValorChave(Conexao, "Dictionary", "PostUntranslatedEntrys"));

                var servico = new PostDictionaryEntriesService(Configurations.GetValorChave(Conexao, "Dictionary", "EndpointAddress").ToString(),
                    Configurations.GetValorChave(Conexao, "Dictionary", "AuthenticationToken").ToString(), lingua);
                // Origem in the posted body comes from this argument, not from the entry's own
                // Origem.
                servico.PushTranslation("Imprimir", "127.0.0.1/Lanletia");

                // The service's loop looks for new keys every 30 seconds.
                Assert.True(api.Pedidos.TryTake(out var pedido, TimeSpan.FromSeconds(45)));
                Assert.Equal("POST", pedido.Metodo);
                Assert.Equal("/api/dictionary", pedido.Endereco.AbsolutePath);
                Assert.Equal("Token-8", pedido.Cabecalhos["Authorization"]);
                Assert.StartsWith("application/json", pedido.Cabecalhos["Content-Type"]);
                var corpo = JObject.Parse(pedido.Corpo);
                // The JSON body carries the language, the key and the origin passed to
                // PushTranslation.
                Assert.Equal(new[] { lingua, "Imprimir", "127.0.0.1/Lanletia" }, new[] { (string)corpo["CodeLang"], (string)corpo["Key"], (string)corpo["Origem"] });
            }
        }

        [Fact]
        public void Descriptions_AreSavedPerLanguage_AndAnEmptyTextRemovesOne()
        {
            Executa("if not exists (select 1 from AMS_Linguas where CodLingua='1') insert into AMS_Linguas (CodLingua, Descricao, Iniciais) values ('1', 'Português', 'pt-PT')");
            Executa("if not exists (select 1 from AMS_Linguas where CodLingua='2') insert into AMS_Linguas (CodLingua, Descricao, Iniciais) values ('2', 'English', 'en-GB')");
            var linguas = Language.Get(Conexao, 1);
            var pt = linguas.Single(l => l.Code == "pt-PT");
            var en = linguas.Single(l => l.Code == "en-GB");
            // Each language's Id is its CodLingua code as a number.
            Assert.Equal(new[] { 1, 2 }, new[] { pt.Id, en.Id });

            var id = Guid.NewGuid().ToString("N");
            var traducaoPt = new Translation(pt);
            traducaoPt.SetText("Mesa");
            var traducaoEn = new Translation(en);
            traducaoEn.SetText("Table");
            var descricao = new Description { Id = id, FieldName = "Descricao", ModuleName = "Artigos", Translations = new List<Translation> { traducaoPt, traducaoEn } };
            Assert.True(Description.Set(Conexao, 1, descricao).HasNoErrors);

            Assert.True(Description.Any(Conexao, 1, id, "Descricao", "Artigos"));
            var lida = Description.GetById(Conexao, 1, id, "Descricao", "Artigos");
            Assert.Equal(new[] { "Mesa", "Table" }, new[] { pt, en }.Select(l => lida.Translations.Single(t => t.Language.Id == l.Id).Text));
            // The RTF read back matches the RTF that SetText produced.
            Assert.Equal(traducaoEn.RTF, lida.Translations.Single(t => t.Language.Id == en.Id).RTF);
            Assert.Contains(Description.Get(Conexao, 1, "Descricao", "Artigos"), d => d.Id == id);

            // Saving an empty English text removes that translation, which then reads back with a
            // null Text.
            traducaoEn.SetText("");
            Assert.True(Description.Set(Conexao, 1, descricao).HasNoErrors);
            Assert.Null(Description.GetById(Conexao, 1, id, "Descricao", "Artigos").Translations.Single(t => t.Language.Id == en.Id).Text);

            // A list is saved, inserted and then updated, under the field and module given, not its descriptions' own (unset here).
            var semCampo = new Description { Id = Guid.NewGuid().ToString("N"), Translations = new List<Translation> { traducaoPt } };
            // The first pass inserts the description and the second pass updates it.
            foreach (var texto in new[] { "Mesa", "Cadeira" })
            {
                traducaoPt.SetText(texto);
                Assert.True(Description.Set(Conexao, 1, "Descricao", "Artigos", new List<Description> { semCampo }).HasNoErrors);
                Assert.Equal(texto, Description.GetById(Conexao, 1, semCampo.Id, "Descricao", "Artigos").Translations.Single(t => t.Language.Id == pt.Id).Text);
            }
        }

        [Fact]
        public void MachineTranslation_AsksTheTranslationApi_AndTextBecomesRtf()
        {
            var palavras = new Dictionary<string, string> { { "Mesa", "Table" } };
            // The process-wide proxy is saved here and restored in the finally block, so later
            // tests are not sent through it.
            var proxyAnterior = WebRequest.DefaultWebProxy;
            using (var api = new HttpStandIn(p =>
            {
                var consulta = HttpUtility.ParseQueryString(p.Endereco.Query);
                // Answers only the Translate path with from=pt-PT and a known word; anything else
                // gets a 400.
                return p.Endereco.AbsolutePath == "/v2/Http.svc/Translate" && consulta["from"] == "pt-PT" && palavras.ContainsKey(consulta["text"])
                    ? Tuple.Create(200, "<string xmlns=\"http://schemas.microsoft.com/2003/10/Serialization/\">" + palavras[consulta["text"]] + "</string>")
                    : Tuple.Create(400, "<string>Bad request</string>");
            }))
            {
                try
                {
                    // The code names the translation service's address; the stand-in answers as the machine's web proxy.
                    WebRequest.DefaultWebProxy = new WebProxy("127.0.0.1", api.Porta);
                    // The XML string element in the 200 answer is unwrapped to "Table".
                    Assert.Equal("Table", Translation.Translate("pt-PT", "en-GB", "Mesa"));
                    // Through a proxy the request carries the full URL, so the host of the
                    // translation service shows.
                    Assert.Equal("api.microsofttranslator.com", api.Pedidos.Take().Endereco.Host);
                    // A 400 answer gives an empty string.
                    Assert.Equal("", Translation.Translate("pt-PT", "en-GB", "Cadeira"));
                    // Each answer gives its connection back: more calls in the same process still get answers.
                    var mais = System.Threading.Tasks.Task.Run(() => new[] { Translation.Translate("pt-PT", "en-GB", "Mesa"), Translation.Translate("pt-PT", "en-GB", "Mesa") });
                    Assert.True(mais.Wait(TimeSpan.FromSeconds(20)));
                    Assert.Equal(new[] { "Table", "Table" }, mais.Result);
                }
                finally
                {
                    WebRequest.DefaultWebProxy = proxyAnterior;
                }
            }

            // SetText builds RTF, and RichEditDocumentServer reads it back; TrimEnd drops the
            // final paragraph break.
            var traducao = new Translation(new Language());
            traducao.SetText("Table");
            Assert.StartsWith(@"{\rtf", traducao.RTF);
            using (var leitor = new RichEditDocumentServer { RtfText = traducao.RTF })
                Assert.Equal("Table", leitor.Text.TrimEnd());
        }
    }
}
