// Stand-in for the ActiproSoftware WPF text library (main window's syntax tab and 001 TestLexer): the
// syntax language (its registered services, lexer and parser) and the code document.
using System;
using System.Collections.Generic;
using System.Linq;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Tagging;
using ActiproSoftware.Text.Tagging.Implementation;
using ActiproSoftware.Text.Utility;

namespace ActiproSoftware.Text.Implementation
{
    public class SyntaxLanguage : ISyntaxLanguage
    {
        private readonly List<KeyValuePair<Type, object>> services = new List<KeyValuePair<Type, object>>();

        public SyntaxLanguage(string key)
        {
            Key = key;
        }

        public string Key { get; }
        internal IEnumerable<object> Services => services.Select(s => s.Value);

        public void RegisterService<T>(T service) where T : class
        {
            services.Add(new KeyValuePair<Type, object>(typeof(T), service));
        }

        public void RegisterParser(IParser parser)
        {
            RegisterService(parser);
        }

        public void RegisterDelimiterAutoCompleter(Analysis.IDelimiterAutoCompleter autoCompleter)
        {
            RegisterService(autoCompleter);
        }

        public T GetService<T>() where T : class
        {
            foreach (var s in services)
            {
                if (s.Key == typeof(T) || s.Value is T) return (T)s.Value;
            }
            return null;
        }
    }

    /// <summary>A document: its current snapshot, its language and the parse data of its text.</summary>
    public class CodeDocument : ICodeDocument
    {
        private ISyntaxLanguage language;

        public CodeDocument()
        {
            CurrentSnapshot = new TextSnapshot(this, "");
        }

        public ITextSnapshot CurrentSnapshot { get; private set; }
        public object ParseData { get; private set; }
        public PropertyDictionary Properties { get; } = new PropertyDictionary();
        public event EventHandler ParseDataChanged;

        public ISyntaxLanguage Language
        {
            get { return language; }
            set
            {
                language = value;
                Properties.Clear();
                SetText(CurrentSnapshot.Text);
            }
        }

        public ITagAggregator<T> CreateTagAggregator<T>() where T : ITag
        {
            return new TagAggregator<T>(this);
        }

        /// <summary>Replaces length characters at offset by the text; the document is parsed again.</summary>
        public bool ReplaceText(TextChangeTypes type, int offset, int length, string text)
        {
            string current = CurrentSnapshot.Text;
            var previous = (TextSnapshot)CurrentSnapshot;
            bool result = SetText(current.Substring(0, offset) + text + current.Substring(offset + length));
            previous.Next = (TextSnapshot)CurrentSnapshot;
            previous.ChangeOffset = offset;
            previous.RemovedLength = length;
            previous.InsertedLength = (text ?? "").Length;
            return result;
        }

        /// <summary>Replaces the whole text (null empties it) and parses it with the language's parser.</summary>
        public bool SetText(string text)
        {
            CurrentSnapshot = new TextSnapshot(this, text ?? "");
            IParser parser = language?.GetService<IParser>();
            if (parser != null)
            {
                ParseData = parser.Parse(new ParseRequest(CurrentSnapshot));
                ParseDataChanged?.Invoke(this, EventArgs.Empty);
            }
            return true;
        }
    }
}

namespace ActiproSoftware.Text.Analysis
{
    /// <summary>Completes the closing delimiter when an opening one is typed (the editor does that; nothing runs here).</summary>
    public interface IDelimiterAutoCompleter
    {
        int OpenParenthesisTokenId { get; }
    }
}

namespace ActiproSoftware.Text.Analysis.Implementation
{
    public class DelimiterAutoCompleter : IDelimiterAutoCompleter
    {
        public bool CanCompleteSquareBraces { get; set; } = true;
        public int OpenCurlyBraceTokenId { get; set; }
        public int OpenParenthesisTokenId { get; set; }
    }
}
