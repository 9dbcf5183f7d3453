/*
 * Bundles a sync timestamp with dictionary entries converted to DictionaryEntryQuery form for
 * transfer.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Lanletia.QuavaTia.Dictionary.Libraries.Models.DTOs
{
    public class DictionaryQuery
    {
        public DictionaryQuery()
        {
        }

        public DictionaryQuery(DateTime? lastSync, List<Dictionaries.Dictionary> dictionaries)
        {
            // A missing lastSync becomes an empty string; otherwise the time is written as digits
            // with a literal T between date and time.
            this.LastSync = lastSync.HasValue ? lastSync.Value.ToString(Datetime_Format) : string.Empty;
            this.DictionaryEntries = dictionaries.Select(d => new DictionaryEntryQuery(d)).ToList();
        }

        public const string Datetime_Format = "yyyyMMddTHHmmss";

        public string LastSync { get; set; }
        public List<DictionaryEntryQuery> DictionaryEntries { get; set; }
        /// <summary>
        /// Neither constructor sets this list, so it stays null until assigned.
        /// </summary>
        public List<int> DictionariesToMaintain { get; set; }
    }
}
