// Stand-in for Microsoft Word as the spell checker drives it by its ProgId "Word.Application"
// (created by the VB runtime's CreateObject, which finds this class beside the program).
// Only the members the spell checker calls; the spelling is checked against the word list of a
// language (Debian's wamerican/wbritish: /usr/share/dict/american-english, british-english).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;

namespace Word
{
    [ComVisible(true), ProgId("Word.Application")]
    public class Application
    {
        public Documents Documents { get; } = new Documents();
        public Languages Languages { get; } = new Languages();
        public int WindowState { get; set; }
        public object Visible { get; set; }
        public void Quit() { }
    }

    public class Documents
    {
        public Document Add() => new Document();
    }

    public class Document
    {
        public Range Content { get; } = new Range();
        /// <summary>Word opens its spelling dialog here; without a person the text stays as it is.</summary>
        public void CheckSpelling() { }
        public void Close(object saveChanges) { }
    }

    public class Range
    {
        public string Text { get; set; } = "";
        public int LanguageID { get; set; } = 1033;
        public SpellingErrors SpellingErrors => new SpellingErrors(this);
    }

    /// <summary>The words of the range its word list lacks (read when asked, as Word's collection is live).</summary>
    public class SpellingErrors
    {
        readonly Range range;
        internal SpellingErrors(Range range) { this.range = range; }
        public int Count => Words().Count();

        IEnumerable<string> Words()
        {
            var list = Languages.WordList(range.LanguageID);
            if (list == null) return Enumerable.Empty<string>();
            // As Word by default: words in capitals and words with digits are not checked.
            return Regex.Matches(range.Text ?? "", @"[\p{L}\d]+(?:'[\p{L}]+)*").Cast<Match>().Select(m => m.Value)
                .Where(w => !w.Any(char.IsDigit) && w.ToUpperInvariant() != w)
                .Where(w => !list.Contains(w) && !list.Contains(w.ToLowerInvariant()));
        }
    }

    public class Languages
    {
        static readonly Dictionary<int, string> files = new Dictionary<int, string> { { 1033, "american-english" }, { 2057, "british-english" } };
        static readonly Dictionary<int, HashSet<string>> lists = new Dictionary<int, HashSet<string>>();

        public Language Item(int languageId) => new Language(languageId);

        /// <summary>The word list of a language, or null when it is not installed.</summary>
        internal static HashSet<string> WordList(int languageId)
        {
            lock (lists)
            {
                if (!lists.TryGetValue(languageId, out var list))
                {
                    var path = files.TryGetValue(languageId, out var name) ? Path.Combine("/usr/share/dict", name) : null;
                    list = path != null && File.Exists(path) ? new HashSet<string>(File.ReadLines(path)) : null;
                    lists[languageId] = list;
                }
                return list;
            }
        }
    }

    public class Language
    {
        readonly int id;
        internal Language(int id) { this.id = id; }
        public object ActiveSpellingDictionary => Languages.WordList(id) == null ? null : "Main";
        public string NameLocal => new System.Globalization.CultureInfo(id).DisplayName;
    }
}
