// Stand-in for the ActiproSoftware WPF text library (main window's syntax tab and 001 TestLexer): lexing.
// The dynamic lexer reads text by the pattern groups and scopes that the language registers: in each
// state its groups are tried in order (a group's longest match wins, after its look-ahead), then the
// start delimiters of its child states' scopes; inside a child state its scope's end delimiter returns to
// the parent. Patterns of type Pattern are literal text; TokenMatch patterns are regular expressions in
// which blanks are ignored and {Whitespace}, {LineTerminator}, {Digit}, {Alpha}, {Word}, {NonWord} name
// character classes. A character no group reads becomes a one-character token of the state's default id.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using ActiproSoftware.Text.Utility;

namespace ActiproSoftware.Text.Lexing
{
    public interface IToken
    {
        int Id { get; }
        string Key { get; }
        int StartOffset { get; }
        int EndOffset { get; }
        int Length { get; }
        TextPosition StartPosition { get; }
    }

    public interface ILexer
    {
        string Key { get; }
    }

    public interface IMergableLexer : ILexer
    {
    }
}

namespace ActiproSoftware.Text.Lexing.Implementation
{
    public enum DynamicLexicalPatternType
    {
        Pattern,
        TokenMatch
    }

    internal class Token : IToken
    {
        public int Id { get; set; }
        public string Key { get; set; }
        public int StartOffset { get; set; }
        public int EndOffset { get; set; }
        public int Length => EndOffset - StartOffset;
        public TextPosition StartPosition { get; set; }
    }

    public abstract class TokenIdProviderBase
    {
        public abstract int MinId { get; }
        public abstract int MaxId { get; }
        public abstract bool ContainsId(int id);
        public abstract string GetDescription(int id);
        public abstract string GetKey(int id);
    }

    public abstract class LexicalStateIdProviderBase
    {
        public abstract int MinId { get; }
        public abstract int MaxId { get; }
        public abstract bool ContainsId(int id);
        public abstract string GetDescription(int id);
        public abstract string GetKey(int id);
    }

    public class LexicalStateBase
    {
        public int Id { get; set; }
        public string Key { get; set; }
    }

    public class DynamicLexicalPattern
    {
        public DynamicLexicalPattern(string pattern)
        {
            Pattern = pattern;
        }

        public string Pattern { get; }
    }

    public class DynamicLexicalPatternGroup
    {
        private List<Regex> regexes;

        public DynamicLexicalPatternGroup(DynamicLexicalPatternType type, string key, IClassificationType classificationType)
        {
            Type = type;
            Key = key;
            ClassificationType = classificationType;
        }

        public DynamicLexicalPatternType Type { get; }
        public string Key { get; }
        public IClassificationType ClassificationType { get; }
        public int TokenId { get; set; }
        public string LookAheadPattern { get; set; }
        public CaseSensitivity CaseSensitivity { get; set; } = CaseSensitivity.Sensitive;
        public List<DynamicLexicalPattern> Patterns { get; } = new List<DynamicLexicalPattern>();

        /// <summary>The length of the longest pattern that matches at the offset, or 0.</summary>
        internal int Match(string text, int offset)
        {
            if (regexes == null)
            {
                string lookAhead = string.IsNullOrEmpty(LookAheadPattern) ? "" : "(?=" + Translate(LookAheadPattern) + ")";
                var options = CaseSensitivity == CaseSensitivity.Insensitive ? RegexOptions.IgnoreCase : RegexOptions.None;
                regexes = Patterns.Select(p => new Regex(@"\G(?:" + (Type == DynamicLexicalPatternType.Pattern ? Regex.Escape(p.Pattern) : Translate(p.Pattern)) + ")" + lookAhead, options)).ToList();
            }
            int best = 0;
            foreach (Regex r in regexes)
            {
                Match m = r.Match(text, offset);
                if (m.Success) best = Math.Max(best, m.Length);
            }
            return best;
        }

        private static readonly Dictionary<string, string> Classes = new Dictionary<string, string>
        {
            { "Whitespace", @"[^\S\r\n]" },
            { "LineTerminator", @"(?:\r\n|\n|\r)" },
            { "Digit", @"[0-9]" },
            { "Alpha", @"\p{L}" },
            { "Word", @"[\p{L}\p{Nd}_]" },
            { "NonWord", @"[^\p{L}\p{Nd}_]" }
        };

        /// <summary>Drops blanks outside character classes and replaces the named classes.</summary>
        private static string Translate(string pattern)
        {
            var result = new StringBuilder();
            bool inClass = false;
            for (int i = 0; i < pattern.Length; i++)
            {
                char c = pattern[i];
                if (c == '\\' && i + 1 < pattern.Length)
                {
                    result.Append(c).Append(pattern[++i]);
                    if ((pattern[i] == 'p' || pattern[i] == 'P') && i + 1 < pattern.Length && pattern[i + 1] == '{')
                    {
                        int close = pattern.IndexOf('}', i);
                        result.Append(pattern, i + 1, close - i);
                        i = close;
                    }
                    continue;
                }
                if (inClass)
                {
                    if (c == ']') inClass = false;
                    result.Append(c);
                }
                else if (c == '[')
                {
                    inClass = true;
                    result.Append(c);
                }
                else if (c == '{' && pattern.IndexOf('}', i) is int end && end > i && Classes.TryGetValue(pattern.Substring(i + 1, end - i - 1), out string cls))
                {
                    result.Append(cls);
                    i = end;
                }
                else if (!char.IsWhiteSpace(c))
                {
                    result.Append(c);
                }
            }
            return result.ToString();
        }
    }

    public class DynamicLexicalScope
    {
        public DynamicLexicalPatternGroup StartLexicalPatternGroup { get; set; }
        public DynamicLexicalPatternGroup EndLexicalPatternGroup { get; set; }
    }

    public class DynamicLexicalState : LexicalStateBase
    {
        public DynamicLexicalState(int id, string key)
        {
            Id = id;
            Key = key;
        }

        public List<DynamicLexicalState> ChildLexicalStates { get; } = new List<DynamicLexicalState>();
        public List<DynamicLexicalPatternGroup> LexicalPatternGroups { get; } = new List<DynamicLexicalPatternGroup>();
        public List<DynamicLexicalScope> LexicalScopes { get; } = new List<DynamicLexicalScope>();
        public IClassificationType DefaultClassificationType { get; set; }
        public int DefaultTokenId { get; set; }
        public string DefaultTokenKey { get; set; }
    }

    public class DynamicLexer : IMergableLexer
    {
        public DynamicLexer()
        {
            LexicalStates.Add(new DynamicLexicalState(0, "Default"));
        }

        public string Key => "Dynamic";
        public IKeyedObservableCollection<DynamicLexicalState> LexicalStates { get; } = new KeyedObservableCollection<DynamicLexicalState>(s => s.Key);
        public DynamicLexicalState DefaultLexicalState => LexicalStates["Default"];

        /// <summary>Reads the whole text as tokens.</summary>
        internal List<IToken> Tokenize(string text)
        {
            var tokens = new List<IToken>();
            var states = new Stack<DynamicLexicalState>();
            states.Push(DefaultLexicalState);
            int offset = 0;
            while (offset < text.Length)
            {
                DynamicLexicalState state = states.Peek();
                int length;
                DynamicLexicalPatternGroup group = null;
                if (states.Count > 1 && (length = Longest(state.LexicalScopes.Select(s => s.EndLexicalPatternGroup), text, offset, out group)) > 0)
                {
                    states.Pop();
                }
                else if ((length = Longest(state.LexicalPatternGroups, text, offset, out group)) > 0)
                {
                }
                else
                {
                    DynamicLexicalState child = null;
                    foreach (DynamicLexicalState c in state.ChildLexicalStates)
                    {
                        length = Longest(c.LexicalScopes.Select(s => s.StartLexicalPatternGroup), text, offset, out group);
                        if (length > 0)
                        {
                            child = c;
                            break;
                        }
                    }
                    if (child != null) states.Push(child);
                }
                if (length == 0) length = 1;
                // StartPosition is never set here, so each token read by this stub keeps the
                // default TextPosition, unlike Actipro's lexer, whose tokens carry the line and
                // character where they start.
                tokens.Add(new Token
                {
                    Id = group?.TokenId ?? state.DefaultTokenId,
                    Key = group?.Key ?? state.DefaultTokenKey,
                    StartOffset = offset,
                    EndOffset = offset + length
                });
                offset += length;
            }
            return tokens;
        }

        /// <summary>Without a lexer the whole text is one token.</summary>
        internal static List<IToken> Untokenized(string text)
        {
            var tokens = new List<IToken>();
            if (text.Length > 0) tokens.Add(new Token { Id = 0, Key = "Text", StartOffset = 0, EndOffset = text.Length });
            return tokens;
        }

        private static int Longest(IEnumerable<DynamicLexicalPatternGroup> groups, string text, int offset, out DynamicLexicalPatternGroup found)
        {
            found = null;
            foreach (DynamicLexicalPatternGroup g in groups)
            {
                if (g == null) continue;
                int length = g.Match(text, offset);
                if (length > 0)
                {
                    found = g;
                    return length;
                }
            }
            return 0;
        }
    }
}

namespace ActiproSoftware.Text.Utility
{
    public interface IKeyedObservableCollection<T> : IList<T>
    {
        T this[string key] { get; }
    }

    internal class KeyedObservableCollection<T> : ObservableCollection<T>, IKeyedObservableCollection<T>
    {
        private readonly Func<T, string> keyOf;

        public KeyedObservableCollection(Func<T, string> keyOf)
        {
            this.keyOf = keyOf;
        }

        public T this[string key] => this.FirstOrDefault(item => keyOf(item) == key);
    }

    /// <summary>Objects kept with a document, one for each key.</summary>
    public class PropertyDictionary : Dictionary<object, object>
    {
        public T GetOrCreateSingleton<T>(object key, Func<T> create)
        {
            if (!TryGetValue(key, out object value))
            {
                value = create();
                this[key] = value;
            }
            return (T)value;
        }

        public bool TryGetValue<T>(object key, out T value)
        {
            if (TryGetValue(key, out object stored) && stored is T typed)
            {
                value = typed;
                return true;
            }
            value = default(T);
            return false;
        }
    }
}
