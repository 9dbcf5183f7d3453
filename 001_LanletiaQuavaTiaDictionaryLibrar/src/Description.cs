/*
 * Reads and writes per-language description rows in AMS_Descricao_Lingua, where a row is keyed by
 * record id (CodRegisto), field name (Atributo), module (Modulo) and language (CodLingua). Each
 * read method first loads the raw rows as Description objects, one per row, carrying that row's
 * language and texts in private properties. It then regroups them into Description objects whose
 * Translations list holds exactly one entry per language from Language.Get, with null texts where
 * no row exists. Set walks those Translations back, and for each language chooses update, delete
 * or insert based on whether a row exists and whether both texts are filled.
 */
using System;
using System.Linq;
using System.ComponentModel.DataAnnotations.Schema;
using System.Collections.Generic;
using Lanletia.GalveTor.Shared.Libraries;
using System.Data;

namespace Lanletia.QuavaTia.Dictionary.Libraries
{
    /// <summary>
    /// Used in two shapes: as a single database row (LanguageId, Text and RTF set, Translations
    /// null), and as a grouped result (Translations set, the three private properties left at
    /// defaults).
    /// </summary>
    public class Description
    {
        public string Id { get; set; }
        public string ModuleName { get; set; }
        public string FieldName { get; set; }
        /// <summary>
        /// Private, so only this class's query mapping can fill it; it exists only to match raw
        /// rows to languages when building Translations.
        /// </summary>
        private int LanguageId { get; set; }
        private string Text { get; set; }
        private string RTF { get; set; }
        public List<Translation> Translations { get; set; }

        /// <summary>
        /// NotMapped excludes this flag from attribute-based schema mapping; no method here reads
        /// or sets it.
        /// </summary>
        [NotMapped]
        public bool Updated { get; set; } = false;

        /// <summary>
        /// Passes the row count for the record, field and module, across all languages, through
        /// BUtils.ACBool.
        /// </summary>
        public static bool Any(string connectionString, int userId, string id, string atributo, string modulo)
        {
            object[] args = null;
            DBHelper.LimpaParametros(ref args);

            DBHelper.AdicionaParametros(ref args, "@Atributo", SqlDbType.VarChar, atributo);
            DBHelper.AdicionaParametros(ref args, "@Modulo", SqlDbType.VarChar, modulo);
            DBHelper.AdicionaParametros(ref args, "@Id", SqlDbType.VarChar, id);

            return BUtils.ACBool(DBHelper.ExecuteScalar(connectionString, $@"select count(1) from AMS_Descricao_Lingua where Atributo=@Atributo and Modulo= @Modulo and CodRegisto=@Id", args));
        }

        /// <summary>
        /// Always returns a Description, even when no rows match; in that case every Translation
        /// has null Text and RTF. The translation list follows the order and contents of
        /// Language.Get, so languages absent from that list are dropped even if rows exist for
        /// them.
        /// </summary>
        public static Description GetById(string connectionString, int userId, string id, string atributo, string modulo)
        {
            object[] args = null;
            DBHelper.LimpaParametros(ref args);

            DBHelper.AdicionaParametros(ref args, "@Atributo", SqlDbType.VarChar, atributo);
            DBHelper.AdicionaParametros(ref args, "@Modulo", SqlDbType.VarChar, modulo);
            DBHelper.AdicionaParametros(ref args, "@Id", SqlDbType.VarChar, id);

            var languages = Language.Get(connectionString, userId);
            // Materialised with ToList because the per-language lookups below scan this list once
            // per language.
            var resultado = DBHelper.ExecuteDataSet(connectionString, $@"select CodRegisto,Modulo,CodLingua,Descricao,DescricaoTxt,Atributo from AMS_Descricao_Lingua where Atributo=@Atributo and Modulo= @Modulo and CodRegisto=@Id", args).Tables[0].Select().Select(l => new Description
            {
                Id = BUtils.ACStr(l["CodRegisto"]),
                ModuleName = BUtils.ACStr(l["Modulo"]),
                LanguageId = BUtils.ACInt(l["CodLingua"]),
                RTF = BUtils.ACStr(l["Descricao"]),
                Text = BUtils.ACStr(l["DescricaoTxt"]),
                FieldName = BUtils.ACStr(l["Atributo"])
            }).ToList();

            return new Description()
            {
                Id = id,
                FieldName = atributo,
                ModuleName = modulo,
                Translations = languages.Select(l => new Translation()
                {
                    Language = l,
                    Text = resultado.FirstOrDefault(d => d.LanguageId == l.Id)?.Text,
                    RTF = resultado.FirstOrDefault(d => d.LanguageId == l.Id)?.RTF
                }).ToList()
            };
        }

        /// <summary>
        /// Returns one Description per distinct record id for the given field and module; records
        /// with no rows do not appear. Example: rows (A, lang 1), (A, lang 2), (B, lang 1) with
        /// languages 1, 2 and 3 give A with texts for 1 and 2 and null for 3, and B with text for 1
        /// and null for 2 and 3.
        /// </summary>
        public static List<Description> Get(string connectionString, int userId, string atributo, string modulo)
        {
            object[] args = null;
            DBHelper.LimpaParametros(ref args);

            DBHelper.AdicionaParametros(ref args, "@Atributo", SqlDbType.VarChar, atributo);
            DBHelper.AdicionaParametros(ref args, "@Modulo", SqlDbType.VarChar, modulo);

            var languages = Language.Get(connectionString, userId);
            var resultado = DBHelper.ExecuteDataSet(connectionString, $@"select CodRegisto,Modulo,CodLingua,Descricao,DescricaoTxt,Atributo from AMS_Descricao_Lingua where Atributo = @Atributo and Modulo = @Modulo", args)
                .Tables[0]
                .Select()
                .Select(l => new Description
                {
                    Id = BUtils.ACStr(l["CodRegisto"]),
                    ModuleName = BUtils.ACStr(l["Modulo"]),
                    LanguageId = BUtils.ACInt(l["CodLingua"]),
                    RTF = BUtils.ACStr(l["Descricao"]),
                    Text = BUtils.ACStr(l["DescricaoTxt"]),
                    FieldName = BUtils.ACStr(l["Atributo"])
                }).ToList();

            // The comparer ignores LanguageId, so this keeps the first raw row of each record as
            // the carrier object; its own Text, RTF and LanguageId remain set but are superseded
            // by Translations.
            var distinctResult = resultado.Distinct(new DescriptionEqualityComparer()).ToList();
            distinctResult.ForEach(description => description.Translations = languages.Select(l => new Translation()
            {
                Language = l,
                Text = resultado.FirstOrDefault(d => d.Id == description.Id && d.LanguageId == l.Id)?.Text,
                RTF = resultado.FirstOrDefault(d => d.Id == description.Id && d.LanguageId == l.Id)?.RTF
            }).ToList());

            return distinctResult;
        }

        /// <summary>
        /// The fieldName and moduleName arguments are used for every row written, ignoring the
        /// FieldName and ModuleName stored on each description. Every description must have a
        /// non-null Translations list, and every translation a Language. Exceptions are logged and
        /// stored in the returned BError rather than thrown, so callers must check it for errors.
        /// </summary>
        public static BError Set(string connectionString, int userId, string fieldName, string moduleName, List<Description> descriptions)
        {
            BError myErr = new BError();
            try
            {
                // Taken once so every row written in this call gets the same timestamp.
                var now = BUtils.GetDataHoraAtual(connectionString);

                foreach (var description in descriptions)
                {
                    foreach (var translation in description.Translations)
                    {
                        object[] args = null;
                        DBHelper.LimpaParametros(ref args);
                        DBHelper.AdicionaParametros(ref args, "@Id", SqlDbType.VarChar, description.Id);
                        DBHelper.AdicionaParametros(ref args, "@Atributo", SqlDbType.VarChar, fieldName);
                        DBHelper.AdicionaParametros(ref args, "@Modulo", SqlDbType.VarChar, moduleName);
                        DBHelper.AdicionaParametros(ref args, "@CodLingua", SqlDbType.Int, translation.Language.Id);
                        if (BUtils.ACBool(DBHelper.ExecuteScalar(connectionString, "SELECT COUNT(1) " +
                            "FROM AMS_Descricao_Lingua " +
                            "WHERE CodRegisto=@Id AND Atributo=@Atributo AND Modulo=@Modulo AND CodLingua=@CodLingua", args)))
                        {
                            // Both Text and RTF must be non-empty to keep the row; clearing either
                            // one deletes the stored translation.
                            if (!string.IsNullOrEmpty(translation.Text) && !string.IsNullOrEmpty(translation.RTF))
                            {
                                // The parameter list is rebuilt from scratch because the update
                                // needs the text and audit values in addition to the four key
                                // parameters.
                                DBHelper.LimpaParametros(ref args);
                                DBHelper.AdicionaParametros(ref args, "@DescricaoTxt", SqlDbType.NVarChar, BUtils.ACNullableStr(translation.Text));
                                DBHelper.AdicionaParametros(ref args, "@Descricao", SqlDbType.NVarChar, BUtils.ACNullableStr(translation.RTF));
                                DBHelper.AdicionaParametros(ref args, "@UtAlt", SqlDbType.Int, userId);
                                DBHelper.AdicionaParametros(ref args, "@DataAlt", SqlDbType.DateTime, now);

                                DBHelper.AdicionaParametros(ref args, "@Id", SqlDbType.VarChar, description.Id);
                                DBHelper.AdicionaParametros(ref args, "@Atributo", SqlDbType.VarChar, fieldName);
                                DBHelper.AdicionaParametros(ref args, "@Modulo", SqlDbType.VarChar, moduleName);
                                DBHelper.AdicionaParametros(ref args, "@CodLingua", SqlDbType.Int, translation.Language.Id);

                                DBHelper.ExecuteUpdate(connectionString, "UPDATE AMS_Descricao_Lingua " +
                                       "SET DescricaoTxt=@DescricaoTxt, Descricao=@Descricao," +
                                       " UtAlt=@UtAlt, DataAlt=@DataAlt " +
                                       "WHERE CodRegisto=@Id AND Atributo=@Atributo AND Modulo=@Modulo AND CodLingua=@CodLingua", args);
                            }
                            else
                            {
                                // Reuses the four key parameters still held in args from the
                                // existence check above, which match this statement's WHERE clause
                                // exactly.
                                DBHelper.ExecuteUpdate(connectionString, "DELETE FROM AMS_Descricao_Lingua " +
                                    "WHERE CodRegisto=@Id AND Atributo=@Atributo AND Modulo=@Modulo AND CodLingua=@CodLingua", args);
                            }
                        }
                        else if (!string.IsNullOrEmpty(translation.Text) && !string.IsNullOrEmpty(translation.RTF))
                        {
                            DBHelper.LimpaParametros(ref args);
                            DBHelper.AdicionaParametros(ref args, "@Id", SqlDbType.VarChar, description.Id);
                            DBHelper.AdicionaParametros(ref args, "@Atributo", SqlDbType.VarChar, fieldName);
                            DBHelper.AdicionaParametros(ref args, "@Modulo", SqlDbType.VarChar, moduleName);
                            DBHelper.AdicionaParametros(ref args, "@CodLingua", SqlDbType.Int, translation.Language.Id);
                            DBHelper.AdicionaParametros(ref args, "@DescricaoTxt", SqlDbType.NVarChar, BUtils.ACNullableStr(translation.Text));
                            DBHelper.AdicionaParametros(ref args, "@Descricao", SqlDbType.NVarChar, BUtils.ACNullableStr(translation.RTF));
                            DBHelper.AdicionaParametros(ref args, "@UtCriacao", SqlDbType.Int, userId);
                            DBHelper.AdicionaParametros(ref args, "@DataCriacao", SqlDbType.DateTime, now);
                            DBHelper.AdicionaParametros(ref args, "@UtAlt", SqlDbType.Int, userId);
                            DBHelper.AdicionaParametros(ref args, "@DataAlt", SqlDbType.DateTime, now);

                            DBHelper.ExecuteUpdate(connectionString, "INSERT INTO AMS_Descricao_Lingua " +
                                "(CodRegisto, Atributo, Modulo, CodLingua, DescricaoTxt, Descricao, UtCriacao, DataCriacao, UtAlt, DataAlt) VALUES " +
                                "(@Id, @Atributo, @Modulo, @CodLingua, @DescricaoTxt, @Descricao, @UtCriacao, @DataCriacao, @UtAlt, @DataAlt)", args);
                        }
                    }
                }

            }
            catch (Exception e)
            {
                BError.LogSystemError(e);
                myErr.SetError(e);
            }
            return myErr;
        }

        /// <summary>
        /// Saves a single description under its own FieldName and ModuleName.
        /// </summary>
        public static BError Set(string connectionString, int userId, Description description)
        {
            return Set(connectionString, userId, description.FieldName, description.ModuleName, new List<Description>() { description });
        }
    }

    /// <summary>
    /// Treats descriptions as the same record when Id, FieldName and ModuleName match, regardless
    /// of language.
    /// </summary>
    class DescriptionEqualityComparer : IEqualityComparer<Description>
    {
        public bool Equals(Description x, Description y)
        {
            return x.Id == y.Id && x.FieldName == y.FieldName && x.ModuleName == y.ModuleName;
        }

        public int GetHashCode(Description obj)
        {
            // Equal triples produce identical concatenated strings and therefore equal hash codes,
            // as Distinct requires.
            return (obj.Id + "_ " + obj.FieldName + "_ " + obj.ModuleName).GetHashCode();
        }
    }
}
