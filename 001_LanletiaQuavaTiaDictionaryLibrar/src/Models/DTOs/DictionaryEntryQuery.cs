/*
 * Mirrors Dictionaries.Dictionary field by field, so an entry can travel as a transfer object and
 * be turned back. The copying constructor maps a Dictionary into this shape and
 * QueryEntryToDictionary maps it back, so the two lists of assignments must be kept matched when a
 * field is added.
 */
using System;

namespace Lanletia.QuavaTia.Dictionary.Libraries.Models.DTOs
{
    public class DictionaryEntryQuery
    {
        public DictionaryEntryQuery() { }

        /// <summary>
        /// Copies all twelve properties one to one; d must not be null, because its members are
        /// read directly.
        /// </summary>
        public DictionaryEntryQuery(Dictionaries.Dictionary d)
        {
            this.ID = d.ID;
            this.UnitID = d.UnitID;
            this.UserID = d.UserID;
            this.Key = d.Key;
            this.CodeLang = d.CodeLang;
            this.EntID = d.EntID;
            this.ModuloID = d.ModuloID;
            this.ListagemID = d.ListagemID;
            this.ListagemPath = d.ListagemPath;
            this.DataAlteracao = d.DataAlteracao;
            this.Value = d.Value;
            this.Sampling = d.Sampling;
        }

        /// <summary>
        /// A null entry does not throw: it yields a new Dictionary left at its default values, so
        /// callers always get an object back rather than null.
        /// </summary>
        public static Dictionaries.Dictionary QueryEntryToDictionary(DictionaryEntryQuery e)
        {
            if (e != null)
            {
                return new Dictionaries.Dictionary()
                {
                    ID = e.ID,
                    UnitID = e.UnitID,
                    UserID = e.UserID,
                    Key = e.Key,
                    CodeLang = e.CodeLang,
                    EntID = e.EntID,
                    ModuloID = e.ModuloID,
                    ListagemID = e.ListagemID,
                    ListagemPath = e.ListagemPath,
                    DataAlteracao = e.DataAlteracao,
                    Value = e.Value,
                    Sampling = e.Sampling
                };
            }

            return new Dictionaries.Dictionary();
        }

        /// <summary>
        /// The nullable ids and date mirror fields an entry may lack; Sampling is a plain bool and
        /// defaults to false.
        /// </summary>
        public int ID { get; set; }
        public string UnitID { get; set; }
        public int? UserID { get; set; }
        public string Key { get; set; }
        public string CodeLang { get; set; }
        public int? EntID { get; set; }
        public int? ModuloID { get; set; }
        public int? ListagemID { get; set; }
        public string ListagemPath { get; set; }
        public DateTime? DataAlteracao { get; set; }
        public string Value { get; set; }
        public bool Sampling { get; set; }
    }
}
