/*
 * Reads every row of the AMS_Linguas table through DBHelper and turns each into a Language with
 * its numeric id, description and initials.
 */
using System.Collections.Generic;
using System.Linq;

using Lanletia.GalveTor.Shared.Libraries;

namespace Lanletia.QuavaTia.Dictionary.Libraries
{
    public class Language
    {
        public Language() { }

        public int Id { get; set; }

        public string Description { get; set; }

        public string Code { get; set; }

        /// <summary>
        /// Returns one Language per table row, in the order the query yields them; an empty table
        /// gives an empty list.
        /// </summary>
        public static List<Language> Get(string connectionString, int userId)
        {
            return DBHelper.ExecuteDataSet(connectionString, @"select * from AMS_Linguas").Tables[0]
               .Select()
               .Select(l => new Language()
               {
                   Id = l["CodLingua"].ACInt(),
                   Description = l["Descricao"].ACStr(),
                   Code = l["Iniciais"].ACStr()
               }
               ).ToList();
        }
    }
}
