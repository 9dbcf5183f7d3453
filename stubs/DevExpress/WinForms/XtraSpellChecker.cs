// Stand-in for DevExpress XtraSpellChecker (WinForms): a SpellChecker component that checks words against the Hunspell dictionaries
// and custom word lists it is given (WeCantSpell.Hunspell). Check(control) - also on the "Check Spelling" item of the controls given
// SetShowSpellCheckMenu - walks the control's misspelled words in a plain dialog (Ignore / Add to dictionary / Cancel; adding
// raises WordAdded); in as-you-type mode the editors in ParentContainer get that item; underlining and the options form are not rebuilt.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DevExpress.Utils.Menu;
using WeCantSpell.Hunspell;

namespace DevExpress.XtraSpellChecker
{
    public enum SpellCheckMode { OnDemand, AsYouType }

    /// <summary>A dictionary the checker consults for one culture (InvariantCulture: every culture).</summary>
    public abstract partial class SpellCheckerDictionaryBase
    {
        private WordList words;
        public string DictionaryPath { get; set; }
        public CultureInfo Culture { get; set; } = CultureInfo.InvariantCulture;
        internal WordList Words => words ?? (words = Load());
        internal abstract WordList Load();
        internal void Reset() => words = null;
        internal bool Applies(CultureInfo culture) => Culture == null || Culture.Equals(CultureInfo.InvariantCulture) || culture == null
            || Culture.Name.Equals(culture.Name, StringComparison.OrdinalIgnoreCase) || Culture.TwoLetterISOLanguageName == culture.TwoLetterISOLanguageName;
    }

    /// <summary>A Hunspell dictionary: DictionaryPath is the .dic file, GrammarPath the .aff file.</summary>
    public partial class HunspellDictionary : SpellCheckerDictionaryBase
    {
        public HunspellDictionary() { }
        public HunspellDictionary(string dictionaryPath, string grammarPath, CultureInfo culture) { DictionaryPath = dictionaryPath; GrammarPath = grammarPath; Culture = culture; }
        public string GrammarPath { get; set; }
        internal override WordList Load() => WordList.CreateFromFiles(DictionaryPath, GrammarPath);
    }

    /// <summary>A plain word list, one word a line; words added by the user go to its file.</summary>
    public partial class SpellCheckerCustomDictionary : SpellCheckerDictionaryBase
    {
        public SpellCheckerCustomDictionary() { }
        public SpellCheckerCustomDictionary(string dictionaryPath, CultureInfo culture) { DictionaryPath = dictionaryPath; Culture = culture; }
        internal override WordList Load() => WordList.CreateFromWords(File.Exists(DictionaryPath ?? "") ? File.ReadAllLines(DictionaryPath).Select(w => w.Trim()).Where(w => w.Length > 0) : Enumerable.Empty<string>());
        public void AddWord(string word)
        {
            if (!string.IsNullOrEmpty(DictionaryPath)) File.AppendAllText(DictionaryPath, word + Environment.NewLine);
            Reset();
        }
    }

    public partial class DictionaryCollection : List<SpellCheckerDictionaryBase> { }

    /// <summary>Per-control spelling options (plain).</summary>
    public partial class OptionsSpelling { }

    public partial class CheckAsYouTypeOptions { public bool CheckControlsInParentContainer { get; set; } }

    public partial class WordAddedEventArgs : EventArgs
    {
        public WordAddedEventArgs(string word) { Word = word; }
        public string Word { get; }
    }
    public delegate void WordAddedEventHandler(object sender, WordAddedEventArgs e);

    public partial class SpellCheckerUnhandledExceptionEventArgs : EventArgs
    {
        public SpellCheckerUnhandledExceptionEventArgs(Exception exception) { Exception = exception; }
        public Exception Exception { get; }
        public bool Handled { get; set; }
    }
    public delegate void SpellCheckerUnhandledExceptionEventHandler(object sender, SpellCheckerUnhandledExceptionEventArgs e);

    public partial class FormShowingEventArgs : CancelEventArgs { }
    public delegate void FormShowingEventHandler(object sender, FormShowingEventArgs e);

    public abstract partial class SpellCheckerBase : Component
    {
        public CultureInfo Culture { get; set; } = CultureInfo.CurrentCulture;
        public DictionaryCollection Dictionaries { get; } = new DictionaryCollection();

        public event WordAddedEventHandler WordAdded;
        public event SpellCheckerUnhandledExceptionEventHandler UnhandledException;

        /// <summary>True when no dictionary of the checker's culture (or a custom list) holds the word.</summary>
        public bool IsMisspelledWord(string word, CultureInfo culture)
        {
            var dicts = Dictionaries.Where(d => d.Applies(culture ?? Culture)).ToList();
            if (dicts.Count == 0 || string.IsNullOrWhiteSpace(word)) return false;
            foreach (var d in dicts)
            {
                try { if (d.Words.Check(word)) return false; }
                catch (Exception ex) { OnUnhandledException(ex); }
            }
            return true;
        }

        public List<string> GetSuggestions(string word, CultureInfo culture)
        {
            var result = new List<string>();
            foreach (var d in Dictionaries.Where(x => x is HunspellDictionary && x.Applies(culture ?? Culture)))
            {
                try { result.AddRange(d.Words.Suggest(word).Where(s => !result.Contains(s))); }
                catch (Exception ex) { OnUnhandledException(ex); }
            }
            return result;
        }

        /// <summary>The misspelled words of a text, in order of appearance.</summary>
        public List<string> GetMisspelledWords(string text) => Regex.Matches(text ?? "", @"[\p{L}][\p{L}\p{M}'’-]*").Cast<Match>()
            .Select(m => m.Value.TrimEnd('-', '\'', '’')).Where(w => !(w.Length > 1 && w.All(char.IsUpper)) && IsMisspelledWord(w, Culture)).ToList();

        /// <summary>Adds a word to the first custom dictionary of the culture (or invariant) and raises WordAdded.</summary>
        public void AddWord(string word)
        {
            Dictionaries.OfType<SpellCheckerCustomDictionary>().FirstOrDefault(d => d.Applies(Culture))?.AddWord(word);
            WordAdded?.Invoke(this, new WordAddedEventArgs(word));
        }

        protected void OnUnhandledException(Exception ex)
        {
            var handler = UnhandledException;
            if (handler == null) throw ex;
            handler(this, new SpellCheckerUnhandledExceptionEventArgs(ex));
        }
    }

    public partial class SpellChecker : SpellCheckerBase, ISupportInitialize
    {
        private readonly HashSet<Control> showMenu = new HashSet<Control>();
        private readonly HashSet<string> ignored = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        public SpellChecker() { }
        public SpellChecker(IContainer container) { container?.Add(this); }

        public SpellCheckMode SpellCheckMode { get; set; } = SpellCheckMode.OnDemand;
        public bool LoadOnDemand { get; set; }
        private Control parentContainer;
        /// <summary>With SpellCheckMode.AsYouType, the text editors in the container get the "Check Spelling" menu item (SetShowSpellCheckMenu).</summary>
        public Control ParentContainer
        {
            get => parentContainer;
            set { parentContainer = value; if (value != null && SpellCheckMode == SpellCheckMode.AsYouType) ShowMenuIn(value); }
        }

        private void ShowMenuIn(Control container)
        {
            foreach (Control c in container.Controls)
                if (c is XtraEditors.TextEdit || c is XtraRichEdit.RichEditControl || c is TextBoxBase) SetShowSpellCheckMenu(c, true); else ShowMenuIn(c);
        }
        public CheckAsYouTypeOptions CheckAsYouTypeOptions { get; } = new CheckAsYouTypeOptions();

        /// <summary>The options form is not rebuilt, so it never shows.</summary>
        public event FormShowingEventHandler OptionsFormShowing { add { } remove { } }

        public void SetSpellCheckerOptions(Control control, OptionsSpelling value) { }
        /// <summary>Adds "Check Spelling" to the control's right-click menu (once), which runs Check(control).</summary>
        public void SetShowSpellCheckMenu(Control control, bool value)
        {
            if (!value || control == null || !showMenu.Add(control)) return;
            DXMenuItem Item() => new DXMenuItem("Check Spelling", (s, e) => Check(control));
            if (control is XtraRichEdit.RichEditControl rich) rich.PopupMenuShowing += (s, e) => e.Menu?.Items.Add(Item());
            else AIIntegration.WinForms.ControlMenus.For(control).Showing += menu => menu.Items.Add(Item());
        }

        /// <summary>Walks the control's misspelled words, asking for each: Yes adds it to the dictionary, No ignores it, Cancel stops.</summary>
        public void Check(Control control)
        {
            if (control == null) return;
            foreach (var word in GetMisspelledWords(control.Text).Distinct())
            {
                if (ignored.Contains(word)) continue;
                var suggestions = GetSuggestions(word, Culture);
                var answer = MessageBox.Show(control.FindForm(), $"\"{word}\"" + (suggestions.Count > 0 ? " → " + string.Join(", ", suggestions.Take(5)) : "") +
                    Environment.NewLine + "Yes: add to dictionary · No: ignore · Cancel: stop", "Spelling", MessageBoxButtons.YesNoCancel);
                if (answer == DialogResult.Cancel) break;
                if (answer == DialogResult.Yes) AddWord(word); else ignored.Add(word);
            }
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraSpellChecker.Native
{
    /// <summary>Registry of which text controller / text box finder serves a control class (kept; the stand-in reads the control's Text).</summary>
    public partial class SpellCheckTextControllersManager
    {
        public static SpellCheckTextControllersManager Default { get; } = new SpellCheckTextControllersManager();
        internal readonly Dictionary<Type, Type> Classes = new Dictionary<Type, Type>();
        public void RegisterClass(Type controlType, Type controllerType) => Classes[controlType] = controllerType;
    }

    public partial class SpellCheckTextBoxBaseFinderManager
    {
        public static SpellCheckTextBoxBaseFinderManager Default { get; } = new SpellCheckTextBoxBaseFinderManager();
        internal readonly Dictionary<Type, Type> Classes = new Dictionary<Type, Type>();
        public void RegisterClass(Type controlType, Type finderType) => Classes[controlType] = finderType;
    }

    public partial class SimpleTextEditTextController { }
    public partial class TextEditTextBoxFinder { }
    public partial class MemoEditTextBoxFinder { }
}
