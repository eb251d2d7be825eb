// Stand-in for the ActiproSoftware WinForms SyntaxEditor (used by 005's script editor): the document.
// It holds the editable body text with a hidden header and footer around it, its lines, offsets, a simple
// token reader, and the span indicators (error marks) that the editor shows. Line breaks are kept as "\n".
using System;
using System.Collections.Generic;

namespace ActiproSoftware.SyntaxEditor
{
    public class Document
    {
        private string text = "";
        private SyntaxLanguage language;
        internal SyntaxEditor Editor;

        public Document()
        {
            SpanIndicatorLayers.Owner = this;
        }

        /// <summary>
        /// HeaderText and FooterText are only stored: no code in this stub reads them, whereas the
        /// library treats them as hidden code before and after the body when it parses for
        /// IntelliPrompt.
        /// </summary>
        public string HeaderText { get; set; } = "";
        public string FooterText { get; set; } = "";
        public bool Modified { get; set; }
        public object LanguageData { get; set; }
        public bool AutoCaseCorrectEnabled { get; set; }
        public Outlining Outlining { get; } = new Outlining();
        public List<object> LineIndicators { get; } = new List<object>();
        public SpanIndicatorLayerCollection SpanIndicatorLayers { get; } = new SpanIndicatorLayerCollection();

        public string Text
        {
            get { return text; }
            set
            {
                text = Normalize(value);
                Editor?.ShowDocumentText();
                TextChanged();
            }
        }

        public int Length => text.Length;

        public SyntaxLanguage Language
        {
            get { return language; }
            set
            {
                language = value;
                Editor?.LanguageLoaded(value);
            }
        }

        public DocumentLineCollection Lines => new DocumentLineCollection(text);

        public void AppendText(string s)
        {
            if (Editor != null) Editor.AppendToView(Normalize(s));
            else
            {
                text += Normalize(s);
                TextChanged();
            }
        }

        /// <summary>The part of the text inside [offset, offset + length); parts outside the text are left out.</summary>
        public string GetSubstring(int offset, int length)
        {
            int start = Math.Max(0, offset);
            int end = Math.Min(text.Length, offset + length);
            return end > start ? text.Substring(start, end - start) : "";
        }

        public TextStream GetTextStream(int offset)
        {
            return new TextStream(text, offset);
        }

        public Position OffsetToPosition(int offset)
        {
            offset = Math.Max(0, Math.Min(offset, text.Length));
            int line = 0, lineStart = 0;
            for (int i = 0; i < offset; i++)
            {
                if (text[i] == '\n')
                {
                    line++;
                    lineStart = i + 1;
                }
            }
            return new Position(line, offset - lineStart);
        }

        internal void TextEditedInView(string newText)
        {
            text = newText;
            TextChanged();
        }

        /// <summary>Marks the document modified; error marks no longer fit the text and are dropped.</summary>
        private void TextChanged()
        {
            Modified = true;
            SpanIndicatorLayers.ClearAll();
            Editor?.RaiseDocumentTextChanged();
        }

        internal static string Normalize(string s)
        {
            return (s ?? "").Replace("\r\n", "\n").Replace('\r', '\n');
        }
    }

    public class Outlining
    {
        /// <summary>
        /// Mode is only stored and no outlining regions are ever built, unlike the library, where
        /// Automatic lets the language create collapsible regions.
        /// </summary>
        public OutliningMode Mode { get; set; }
    }

    public enum OutliningMode
    {
        None,
        Automatic
    }

    public struct Position
    {
        public Position(int line, int character)
        {
            Line = line;
            Character = character;
        }

        public int Line { get; }
        public int Character { get; }
    }

    public class DocumentLine
    {
        internal DocumentLine(int startOffset, int length)
        {
            StartOffset = startOffset;
            Length = length;
        }

        public int StartOffset { get; }
        public int Length { get; }
    }

    public class DocumentLineCollection
    {
        private readonly List<DocumentLine> lines = new List<DocumentLine>();

        internal DocumentLineCollection(string text)
        {
            int start = 0;
            for (int i = 0; i <= text.Length; i++)
            {
                if (i == text.Length || text[i] == '\n')
                {
                    lines.Add(new DocumentLine(start, i - start));
                    start = i + 1;
                }
            }
        }

        public int Count => lines.Count;

        public DocumentLine this[int index] => lines[index];
    }

    public struct TextRange
    {
        public TextRange(int startOffset, int endOffset)
        {
            StartOffset = startOffset;
            EndOffset = endOffset;
        }

        public int StartOffset { get; }
        public int EndOffset { get; }
        public int AbsoluteLength => Math.Abs(EndOffset - StartOffset);
        internal int First => Math.Min(StartOffset, EndOffset);
        internal int Last => Math.Max(StartOffset, EndOffset);
    }

    public interface IToken
    {
        bool IsWhitespace { get; }
        int StartOffset { get; }
        int EndOffset { get; }
    }

    internal class Token : IToken
    {
        public bool IsWhitespace { get; set; }
        public int StartOffset { get; set; }
        public int EndOffset { get; set; }
    }

    /// <summary>
    /// Reads the text as tokens: runs of white space, runs of letters, digits and '_', and single other characters.
    /// </summary>
    public class TextStream
    {
        private readonly string text;
        private int offset;

        internal TextStream(string text, int offset)
        {
            this.text = text;
            this.offset = Math.Max(0, Math.Min(offset, text.Length));
        }

        public string TokenText { get; private set; } = "";

        /// <summary>Reads the token that ends at the current offset and moves before it; null at the start of the text.</summary>
        public IToken ReadTokenReverse()
        {
            if (offset == 0) return null;
            int end = offset;
            char c = text[end - 1];
            int start = end - 1;
            // Token bounds come from these fixed character classes, not from the language's lexer
            // as in the library, so a string literal or comment is split here into many tokens.
            if (char.IsWhiteSpace(c))
            {
                while (start > 0 && char.IsWhiteSpace(text[start - 1])) start--;
            }
            else if (IsWordChar(c))
            {
                while (start > 0 && IsWordChar(text[start - 1])) start--;
            }
            offset = start;
            TokenText = text.Substring(start, end - start);
            return new Token { IsWhitespace = char.IsWhiteSpace(c), StartOffset = start, EndOffset = end };
        }

        private static bool IsWordChar(char c)
        {
            return char.IsLetterOrDigit(c) || c == '_';
        }
    }

    public class SpanIndicator
    {
    }

    public class SyntaxErrorSpanIndicator : SpanIndicator
    {
    }

    public class SpanIndicatorLayer
    {
        public const string SyntaxErrorKey = "SyntaxError";

        private readonly List<KeyValuePair<SpanIndicator, TextRange>> spans = new List<KeyValuePair<SpanIndicator, TextRange>>();
        internal Document Owner;

        public SpanIndicatorLayer(string key, int displayPriority)
        {
            Key = key;
            DisplayPriority = displayPriority;
        }

        public string Key { get; }
        public int DisplayPriority { get; }
        internal IEnumerable<KeyValuePair<SpanIndicator, TextRange>> Spans => spans;

        public bool OverlapsWith(TextRange range)
        {
            foreach (var span in spans)
            {
                if (span.Value.First < range.Last && range.First < span.Value.Last) return true;
            }
            return false;
        }

        public void Add(SpanIndicator indicator, TextRange range)
        {
            spans.Add(new KeyValuePair<SpanIndicator, TextRange>(indicator, range));
            Owner?.Editor?.ShowIndicators();
        }

        public void Clear()
        {
            spans.Clear();
            Owner?.Editor?.ShowIndicators();
        }
    }

    public class SpanIndicatorLayerCollection : IEnumerable<SpanIndicatorLayer>
    {
        private readonly List<SpanIndicatorLayer> layers = new List<SpanIndicatorLayer>();
        internal Document Owner;

        /// <summary>The layer with this key, or null.</summary>
        public SpanIndicatorLayer this[string key] => layers.Find(l => l.Key == key);

        public void Add(SpanIndicatorLayer layer)
        {
            layer.Owner = Owner;
            layers.Add(layer);
        }

        internal void ClearAll()
        {
            foreach (var layer in layers) if (layer.Spans.GetEnumerator().MoveNext()) layer.Clear();
        }

        public IEnumerator<SpanIndicatorLayer> GetEnumerator()
        {
            return layers.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
