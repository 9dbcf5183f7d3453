namespace Lanletia.QuavaTia.Dictionary.Libraries.Models.DTOs
{
    /// <summary>
    /// Body posted to the dictionary API for a key that has no translation yet (PostDictionaryEntriesService):
    /// the language, the key as it was asked for and where it was asked from.
    /// </summary>
    public class CreateDictionaryEntryCommand
    {
        public CreateDictionaryEntryCommand(string codeLang, string key, string origem)
        {
            this.CodeLang = codeLang;
            this.Key = key;
            this.Origem = origem;
        }

        public string CodeLang { get; set; }
        public string Key { get; set; }
        public string Origem { get; set; }
    }
}
