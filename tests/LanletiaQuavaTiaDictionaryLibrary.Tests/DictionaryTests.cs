/*
 * Tests the dictionary library against the shared SQL Server database. They cover loading and
 * translating through DictionaryStorage, reading the DictionaryMode setting, saving, editing,
 * excluding and deleting entries through maintenance, refusing duplicate entries, and reading
 * entries changed since a sync into the DTOs. Each test uses a new language code from NovaLingua
 * and filters results to that code, so rows left by other tests or earlier runs do not get in the
 * way. Rows written directly take IDs from 20000000 upward, and the tests check that entries saved
 * through maintenance get IDs below 10000000.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Lanletia.GalveTor.Shared.Libraries;
using Xunit;
using static Lanletia.QuavaTia.Dictionary.Libraries.Tests.Db;

namespace Lanletia.QuavaTia.Dictionary.Libraries.Tests
{
    public class DictionaryTests
    {
        /// <summary>
        /// A random start from 20,000,000 to 29,999,990 in steps of 10, then one more per row. For
        /// example, Next returning 5 gives 20000050, so separate runs on the same database rarely
        /// pick the same IDs.
        /// </summary>
        private static int proximoId = 20000000 + new Random().Next(1000000) * 10;

        /// <summary>A row written straight into Dictionaries (server range), as the dictionary service would leave it.</summary>
        private static int Entrada(string lingua, string chave, string valor, int? moduloId = null, int? listagemId = null, DateTime? alteracao = null)
        {
            var id = proximoId++;
            // A null module, listing or date is stored as SQL NULL, and Sampling is always 0 for
            // these rows.
            Executa("insert into Dictionaries (ID, [Key], Value, CodeLang, ModuloID, ListagemID, DataAlteracao, Sampling) values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, 0)",
                id, chave, valor, lingua, moduloId, listagemId, alteracao);
            return id;
        }

        private static Dictionaries.Dictionary Nova(string lingua, string chave, string valor)
        {
            // ID and change date are left unset so that the library can fill them.
            return new Dictionaries.Dictionary { CodeLang = lingua, Key = chave, Value = valor };
        }

        private static void SemErros(BError resultado)
        {
            // The failure message joins the exception texts and the error string, so a failed
            // assert shows the cause.
            Assert.True(resultado.HasNoErrors, string.Join(" ", resultado.Excecoes.Select(e => e.ToString())) + resultado.GetErrorsAsString());
        }

        private static List<Dictionaries.Dictionary> Manutencao(string lingua)
        {
            // The maintenance list covers every language, so it is cut down to this test's
            // language.
            return Dictionaries.GetDictionariesToMaintenance(Conexao).Where(d => d.CodeLang == lingua).ToList();
        }

        [Fact]
        public void Storage_LoadsTheLanguageAndListing_AndTranslatesKeysAndMessages()
        {
            var lingua = NovaLingua();
            Entrada(lingua, "Gravar", "Save");
            Entrada(lingua, "Gravar", "Store", moduloId: 7);
            Entrada(lingua, "Gravar", "Keep", listagemId: 12);
            Entrada(lingua, "Apagar", "Delete", listagemId: 99);
            Entrada(NovaLingua(), "Sair", "Beenden");
            Entrada(lingua, "Campo {0} obrigatório.", "Field {0} is required.");
            Entrada(lingua, "Nome", "Name");

            // The storage is built for this language, the keys to load and listing 12, with the
            // remaining arguments null or false.
            var storage = new DictionaryStorage(Conexao, null, null, null, lingua, new List<string> { "Gravar", "Apagar", "Sair", "Campo {0} obrigatório.", "Nome" }, 12, false);

            // With no module or listing given, the entry with neither set is used.
            Assert.Equal("Save", storage.Translate("Gravar"));
            // Module 7 selects the module's own entry, "Store".
            Assert.Equal("Store", storage.Translate("Gravar", 7));
            Assert.Equal("Keep", storage.Translate("Gravar", null, 12, null));
            // The trailing colon is kept: "Gravar:" comes back as "Save" plus ":".
            Assert.Equal("Save:", storage.Translate("Gravar:"));
            // Another listing's entry and another language's entry are not loaded: the key comes back as asked.
            Assert.Equal("Apagar", storage.Translate("Apagar"));
            // "Sair" exists only in another language, so the key comes back unchanged.
            Assert.Equal("Sair", storage.Translate("Sair"));

            var erro = new BError();
            // The error's message is a dictionary key with a placeholder, and its argument is
            // marked translatable, so "Nome" becomes "Name" before it is put in.
            erro.SetArgs(erro.SetError("Campo {0} obrigatório."), "Nome", BError.enumArgType.Translatable);
            var mensagem = storage.Translate(erro, null, null, null, lingua);
            Assert.True(mensagem.HasErrors);
            // Traced: "Campo {0} obrigatório." becomes "Field {0} is required.", and {0} takes
            // "Name".
            Assert.Equal("Field Name is required.", mensagem.Errors);
        }

        [Fact]
        public void DictionaryMode_IsServerOnlyForS()
        {
            // The stored value "S" reads as Server, and "C" reads as Client.
            Configura("Dictionary", "DictionaryMode", "S");
            Assert.Equal(Dictionaries.EnumDictionaryMode.Server, Dictionaries.GetDictionaryMode(Conexao));
            Configura("Dictionary", "DictionaryMode", "C");
            Assert.Equal(Dictionaries.EnumDictionaryMode.Client, Dictionaries.GetDictionaryMode(Conexao));
        }

        [Fact]
        public void Maintenance_SavesEditsExcludesAndDeletesEntries()
        {
            // The mode row is shared by all tests, so each maintenance test sets it itself.
            Configura("Dictionary", "DictionaryMode", "C");
            var lingua = NovaLingua();
            SemErros(Dictionaries.SetDictionariesManutencao(Conexao, new List<Dictionaries.Dictionary> { Nova(lingua, "Fechar", "Close"), Nova(lingua, "Abrir", "Open") }, null));

            var entradas = Manutencao(lingua);
            Assert.Equal(new[] { "Abrir", "Fechar" }, entradas.Select(d => d.Key).OrderBy(k => k));
            // Maintenance-saved entries get IDs from 1 to 9,999,999, below the direct-insert
            // range, and a change date.
            Assert.All(entradas, d => Assert.True(d.ID > 0 && d.ID < 10000000 && d.DataAlteracao.HasValue));

            var fechar = entradas.Single(d => d.Key == "Fechar");
            fechar.Value = "Shut";
            SemErros(Dictionaries.SetDictionariesManutencao(Conexao, new List<Dictionaries.Dictionary> { fechar }, null));
            // A new storage is loaded so that the edited value is read from the database.
            Assert.Equal("Shut", new DictionaryStorage(Conexao, null, null, null, lingua, new List<string> { "Fechar" }, null, false).Translate("Fechar"));
            // A row whose value was cleared is skipped: saving it alone changes nothing and reports no error.
            fechar.Value = "";
            SemErros(Dictionaries.SetDictionariesManutencao(Conexao, new List<Dictionaries.Dictionary> { fechar }, null));

            // Excluding by key removes "Abrir" from the maintenance list.
            SemErros(Dictionaries.SetDictionariesExcluded(Conexao, new List<string> { "Abrir" }));
            Assert.Equal(new[] { "Fechar" }, Manutencao(lingua).Select(d => d.Key));

            // Deleting by ID returns a result whose ID is that number as text.
            var apagado = Dictionaries.DeleteDictionary(Conexao, fechar.ID);
            Assert.Equal(fechar.ID.ToString(), apagado.GetID());
            Assert.Empty(Manutencao(lingua));

            var ajuda = Nova(lingua, "Ajuda", "Help");
            // Saving in client mode writes the new ID back onto the entry object and also returns
            // it as text.
            var gravado = Dictionaries.SetEntradasDicionario(Conexao, 1, new List<Dictionaries.Dictionary> { ajuda }, Dictionaries.EnumDictionaryMode.Client);
            SemErros(gravado);
            Assert.True(ajuda.ID > 0);
            Assert.Equal(ajuda.ID.ToString(), gravado.GetID());
            Assert.Equal("Help", new DictionaryStorage(Conexao, null, null, null, lingua, new List<string> { "Ajuda" }, null, false).Translate("Ajuda"));
        }

        [Fact]
        public void Maintenance_RepeatedEntriesAreRefusedAndNothingIsSaved()
        {
            Configura("Dictionary", "DictionaryMode", "C");
            var lingua = NovaLingua();
            // Two entries share the key "Novo" in the same language.
            var resultado = Dictionaries.SetDictionariesManutencao(Conexao, new List<Dictionaries.Dictionary> { Nova(lingua, "Novo", "New"), Nova(lingua, "Novo", "New one"), Nova(lingua, "Ver", "View") }, null);
            Assert.True(resultado.HasErrors());
            // Nothing was stored, not even the distinct "Ver" entry.
            Assert.Empty(Manutencao(lingua));
        }

        [Fact]
        public void Sync_ReadsServerEntriesChangedSinceTheLastSync_IntoTheDTOs()
        {
            var lingua = NovaLingua();
            var ultima = new DateTime(2024, 3, 5, 14, 7, 9);
            // One entry is changed before the last sync and one after it; only the later one
            // should come back.
            Entrada(lingua, "Antigo", "Old", alteracao: ultima.AddDays(-1));
            var id = Entrada(lingua, "Recente", "Recent", moduloId: 3, alteracao: ultima.AddHours(1));

            var consulta = new Models.DTOs.DictionaryQuery(ultima, Dictionaries.GetDictionariesToSync(Conexao, ultima).Where(d => d.CodeLang == lingua).ToList());

            // LastSync is the sync time formatted as yyyyMMdd, then "T", then HHmmss.
            Assert.Equal("20240305T140709", consulta.LastSync);
            var entrada = Assert.Single(consulta.DictionaryEntries);
            var copia = Models.DTOs.DictionaryEntryQuery.QueryEntryToDictionary(entrada);
            // Turning the DTO back into a dictionary entry keeps its ID, key, value, module and
            // change date.
            Assert.Equal(new object[] { id, "Recente", "Recent", 3, ultima.AddHours(1) }, new object[] { copia.ID, copia.Key, copia.Value, copia.ModuloID, copia.DataAlteracao });
        }
    }
}
