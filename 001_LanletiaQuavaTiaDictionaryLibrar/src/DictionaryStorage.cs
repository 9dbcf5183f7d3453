/*
 * Holds translation entries in memory, grouped by key, and resolves text for a key using the most
 * specific matching entry. A store is built either from the database through
 * Dictionaries.GetDictionariesToTranslate or by filtering another store down to one language.
 * Translate parses the incoming key, finds its entries and tries module, listing id, listing path
 * and finally a generic entry in that order, returning the original key when nothing matches.
 * Error objects are turned into display text by translating each message and its non-numeric,
 * non-date arguments, then formatting them together.
 */
using Lanletia.GalveTor.Shared.Libraries;
using Lanletia.GalveTor.Shared.Libraries.Exceptions;
using Lanletia.GalveTor.Shared.Libraries.Interfaces.Reporting;
using Lanletia.GalveTor.Shared.Libraries.Models;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Lanletia.QuavaTia.Dictionary.Libraries
{
    public class DictionaryStorage : IDictionaryStorage
    {
        /// <summary>
        /// Maps a parsed key to all entries for it; the entries in a list can differ by module,
        /// listing, listing path and language.
        /// </summary>
        public readonly Dictionary<string, List<Dictionaries.Dictionary>> Dictionaries = new Dictionary<string, List<Dictionaries.Dictionary>>();

        /// <summary>
        /// Copies only entries whose CodeLang equals codeLang, regroups them by Key and sorts each
        /// list by ID, so a key with no entry in that language is absent from the new store.
        /// </summary>
        public DictionaryStorage(DictionaryStorage dictionaryStorage, string codeLang)
        {
            var dictionaries = new List<Dictionaries.Dictionary>();

            // Obtain all translations regarding Lang
            Dictionaries = new System.Collections.Generic.Dictionary<string, List<Dictionaries.Dictionary>>();
            foreach (var key in dictionaryStorage.Dictionaries.Keys)
            {
                foreach (var dictionary in dictionaryStorage.Dictionaries[key])
                {
                    if (dictionary.CodeLang == codeLang)
                    {
                        dictionaries.Add(dictionary);
                    }
                }
            }

            // Replaces the empty dictionary assigned above; readonly fields may be reassigned
            // inside a constructor.
            Dictionaries = dictionaries.GroupBy(d => d.Key).ToDictionary(key => key.Key, listOfDictionaries => listOfDictionaries.OrderBy(d => d.ID).ToList());

            dictionaries = null;
        }

        public DictionaryStorage(string connectionString, int? userId, string unitId, int? entId, string codeLang, List<string> keys, int? listagemId, bool listagemEspecifica)
        {
            // Obtain All sqldictionaries
            // Obtain all translations regarding Lang
            Dictionaries = Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.GetDictionariesToTranslate(connectionString, userId, BUtils.ACStr(unitId), entId, codeLang, keys, listagemId, listagemEspecifica)
                .GroupBy(d => d.Key).ToDictionary(key => key.Key, listOfDictionaries => listOfDictionaries.ToList());
        }

        /// <summary>
        /// A key that parses as a double under the current culture, such as "12.5", never counts as
        /// translatable, even when the store holds it.
        /// </summary>
        public bool HasTranslation(string treatedkey)
        {
            return Dictionaries != null && treatedkey != null && Dictionaries.ContainsKey(treatedkey) && !IsNumeric(treatedkey);
        }

        public string Translate(string key)
        {
            return Translate(key, null, null, null, null);
        }

        public string Translate(string key, int? moduloId)
        {
            return Translate(key, moduloId, null, null, null);
        }

        public string Translate(string key, int? moduloId, int? listagemId, string listagemPath)
        {
            return Translate(key, moduloId, listagemId, listagemPath, null);
        }

        /// <summary>
        /// Successes and warnings are kept separately, while validation, audit and question
        /// messages are merged into Errors, joined with "\n" and skipping empty groups.
        /// </summary>
        public BError.ErrorMessage Translate(BError myErr, int? moduloId, int? listagemId, string listagemPath, string culture)
        {
            var msg = new BError.ErrorMessage();
            msg.HasErrors = myErr.HasErrors();
            msg.Successes = GetErrorsAsString(myErr, BError.enumErrorType.Success, moduloId, listagemId, listagemPath, culture);
            msg.Warnings = GetErrorsAsString(myErr, BError.enumErrorType.Warning, moduloId, listagemId, listagemPath, culture);
            msg.Errors = string.Join("\n", new string[] { GetErrorsAsString(myErr, BError.enumErrorType.Validate, moduloId, listagemId, listagemPath, culture), GetErrorsAsString(myErr, BError.enumErrorType.Audit, moduloId, listagemId, listagemPath, culture), GetErrorsAsString(myErr, BError.enumErrorType.Question, moduloId, listagemId, listagemPath, culture) }.ToList().Where(s => !string.IsNullOrEmpty(s)));
            msg.Id = myErr.GetID();
            return msg;
        }

        /// <summary>
        /// A null or empty culture matches entries of any language. Example: for entries with
        /// module 3 giving "A" and a generic one giving "B", moduloId 3 yields "A" and moduloId 5
        /// falls through to "B". Any failure is rethrown wrapped in BErrorException.
        /// </summary>
        public string Translate(string key, int? moduloId, int? listagemId, string listagemPath, string culture)
        {
            try
            {
                if (string.IsNullOrEmpty(key)) return key;

                var treatedKey = Lanletia.QuavaTia.Dictionary.Libraries.Dictionaries.Dictionary.ParseKey(key);

                if (HasTranslation(treatedKey))
                {
                    var entryOnDictionary = Dictionaries[treatedKey];
                    if (moduloId != null && entryOnDictionary.Any(d => d.ModuloID == moduloId && (d.CodeLang == culture || string.IsNullOrEmpty(culture))))
                    {
                        return GetValue(key, treatedKey, entryOnDictionary.First(d => d.ModuloID == moduloId && (d.CodeLang == culture || string.IsNullOrEmpty(culture))).Value);
                    }

                    if (listagemId != null && entryOnDictionary.Any(d => d.ListagemID != null && d.ListagemID == listagemId && (d.CodeLang == culture || string.IsNullOrEmpty(culture))))
                    {
                        return GetValue(key, treatedKey, entryOnDictionary.First(d => d.ListagemID != null && d.ListagemID == listagemId && (d.CodeLang == culture || string.IsNullOrEmpty(culture))).Value);
                    }

                    if (!string.IsNullOrEmpty(listagemPath) && entryOnDictionary.Any(d => !string.IsNullOrEmpty(d.ListagemPath) && d.ListagemPath == listagemPath && (d.CodeLang == culture || string.IsNullOrEmpty(culture))))
                    {
                        return GetValue(key, treatedKey, entryOnDictionary.First(d => !string.IsNullOrEmpty(d.ListagemPath) && d.ListagemPath == listagemPath && (d.CodeLang == culture || string.IsNullOrEmpty(culture))).Value);
                    }

                    // A generic entry has no module, listing id or listing path; if none matches
                    // the culture, the untranslated key is returned.
                    if (entryOnDictionary.Any(d => d.ModuloID == null && d.ListagemID == null && string.IsNullOrEmpty(d.ListagemPath) && (d.CodeLang == culture || string.IsNullOrEmpty(culture))))
                    {
                        return GetValue(key, treatedKey, entryOnDictionary.First(d => d.ModuloID == null && d.ListagemID == null && string.IsNullOrEmpty(d.ListagemPath) && (d.CodeLang == culture || string.IsNullOrEmpty(culture))).Value);
                    }

                    return key;
                }
                else
                {
                    return key;
                }
            }
            catch (Exception e)
            {
                throw new BErrorException(e);
            }
        }

        /// <summary>
        /// When the parsed key differs from the raw key, only its first occurrence inside the raw
        /// key is replaced, keeping the surrounding text; for key "x K y" with parsed key "K" the
        /// result is "x " + value + " y". The parsed key must occur in the raw key.
        /// </summary>
        private static string GetValue(string key, string treatedKey, string value)
        {
            if (key.Equals(treatedKey, StringComparison.InvariantCulture))
            {
                return value;
            }

            var index = key.IndexOf(treatedKey);

            return key.Substring(0, index) + value + key.Substring(index + treatedKey.Length);
        }

        private bool IsNumeric(string text)
        {
            return Double.TryParse(text, out double d);
        }

        private bool IsDate(string text)
        {
            return DateTime.TryParse(text, out DateTime d);
        }

        private string GetErrorsAsString(BError myErr, BError.enumErrorType errorType, int? moduloId, int? listagemId, string listagemPath, string culture)
        {
            return string.Join(Environment.NewLine, GetErrorsAsList(myErr, errorType, moduloId, listagemId, listagemPath, culture));
        }

        private List<string> GetErrorsAsList(BError myErr, BError.enumErrorType errorType, int? moduloId, int? listagemId, string listagemPath, string culture)
        {
            return myErr.GetErrorsAsStructure(errorType).Select(x => GetErrorAsString(x, moduloId, listagemId, listagemPath, culture)).ToList();
        }

        /// <summary>
        /// The message itself is translated first and used as the format string. The date test runs
        /// before the numeric one, so an argument that parses as both is formatted as a date, while
        /// numbers pass through untouched and any other argument is translated with the same
        /// context.
        /// </summary>
        private string GetErrorAsString(Error error, int? moduloId, int? listagemId, string listagemPath, string culture)
        {
            return string.Format(Translate(error.Message, moduloId, listagemId, listagemPath, culture), error.Arguments.Select(x =>
            {
                if (IsDate(x.Argument.ToString()))
                {
                    return BCulture.GetDate(DateTime.Parse(x.Argument.ToString()));
                }
                else if (IsNumeric(x.Argument.ToString()))
                {
                    return x.Argument;
                }
                else return Translate(x.Argument.ToString(), moduloId, listagemId, listagemPath, culture);
            }).ToArray());
        }
    }
}
