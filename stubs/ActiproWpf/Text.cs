// Stand-in for the ActiproSoftware WPF text library (main window's syntax tab and 001 TestLexer): the text
// model. A document holds its text as immutable snapshots; a snapshot reads its text as tokens through the
// lexer of the document's language. WPF code does not run here; this keeps the state the code reads.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Tagging;
using ActiproSoftware.Text.Utility;

namespace ActiproSoftware.Text
{
    public enum CaseSensitivity
    {
        Sensitive,
        Insensitive
    }

    public enum TextChangeTypes
    {
        Replace
    }

    public enum LineTerminator
    {
        CarriageReturnNewline,
        Newline
    }

    public interface IClassificationType
    {
        string Key { get; }
        string Description { get; }
    }

    public static class ClassificationTypes
    {
        public static IClassificationType Comment { get; } = new Implementation.ClassificationType("Comment", "Comment");
        public static IClassificationType OtherError { get; } = new Implementation.ClassificationType("OtherError", "Other Error");
    }

    public interface IExampleTextProvider
    {
        string ExampleText { get; }
    }

    public interface ISyntaxLanguage
    {
        string Key { get; }
        T GetService<T>() where T : class;
    }

    public struct TextPosition
    {
        public TextPosition(int line, int character)
        {
            Line = line;
            Character = character;
        }

        public int Line { get; }
        public int Character { get; }
    }

    public struct TextPositionRange
    {
        public TextPositionRange(TextPosition startPosition, TextPosition endPosition)
        {
            StartPosition = startPosition;
            EndPosition = endPosition;
        }

        public TextPosition StartPosition { get; }
        public TextPosition EndPosition { get; }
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
        public int Length => EndOffset - StartOffset;

        public static TextRange FromSpan(int startOffset, int length)
        {
            return new TextRange(startOffset, startOffset + length);
        }
    }

    public struct TextSnapshotOffset
    {
        public TextSnapshotOffset(ITextSnapshot snapshot, int offset)
        {
            Snapshot = snapshot;
            Offset = offset;
        }

        public ITextSnapshot Snapshot { get; }
        public int Offset { get; }

        /// <summary>
        /// The same position in a later snapshot of the document, following each replacement made since:
        /// text inserted at the position stays after it when the mode is Inclusive, a removed span holding it
        /// moves it to the span's start.
        /// </summary>
        public TextSnapshotOffset TranslateTo(ITextSnapshot target, TextOffsetTrackingMode mode)
        {
            int offset = Offset;
            for (var s = Snapshot as Implementation.TextSnapshot; s != null && s != target; s = s.Next)
            {
                if (s.Next == null) break;
                if (offset > s.ChangeOffset + s.RemovedLength || (offset == s.ChangeOffset + s.RemovedLength && (s.RemovedLength > 0 || mode == TextOffsetTrackingMode.Exclusive)))
                    offset += s.InsertedLength - s.RemovedLength;
                else if (offset > s.ChangeOffset)
                    offset = s.ChangeOffset;
            }
            return new TextSnapshotOffset(target, offset);
        }
    }

    public enum TextOffsetTrackingMode
    {
        Inclusive,
        Exclusive
    }

    public struct TextSnapshotRange
    {
        public TextSnapshotRange(ITextSnapshot snapshot, int startOffset, int endOffset)
        {
            Snapshot = snapshot;
            TextRange = new TextRange(startOffset, endOffset);
        }

        public TextSnapshotRange(ITextSnapshot snapshot, TextRange textRange)
        {
            Snapshot = snapshot;
            TextRange = textRange;
        }

        public ITextSnapshot Snapshot { get; }
        public TextRange TextRange { get; }
        public int StartOffset => TextRange.StartOffset;
        public int EndOffset => TextRange.EndOffset;
        public bool IsZeroLength => TextRange.Length == 0;
        public string Text => Snapshot.Text.Substring(StartOffset, TextRange.Length);
    }

    public class NormalizedTextSnapshotRangeCollection : IEnumerable<TextSnapshotRange>
    {
        private readonly List<TextSnapshotRange> ranges;

        public NormalizedTextSnapshotRangeCollection(IEnumerable<TextSnapshotRange> ranges)
        {
            // Only sorts the ranges by start offset, so overlapping or duplicate ranges stay
            // separate here, unlike Actipro's normalized collection, which also merges overlapping
            // ranges.
            this.ranges = ranges.OrderBy(r => r.StartOffset).ToList();
        }

        public IEnumerator<TextSnapshotRange> GetEnumerator()
        {
            return ranges.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    public interface ITextSnapshot
    {
        ICodeDocument Document { get; }
        string Text { get; }
        int Length { get; }
        bool HasContent { get; }
        TextRange TextRange { get; }
        string GetText(LineTerminator lineTerminator);
        string GetSubstring(int offset, int length);
        ITextSnapshotReader GetReader(int offset);
        int PositionToOffset(TextPosition position);
        TextPosition OffsetToPosition(int offset);
    }

    /// <summary>Reads a snapshot's tokens forwards and backwards from an offset.</summary>
    public interface ITextSnapshotReader
    {
        IToken Token { get; }
        string TokenText { get; }
        int Offset { get; set; }
        bool IsAtSnapshotLineStart { get; }
        bool IsAtSnapshotLineEnd { get; }
        bool IsAtSnapshotEnd { get; }
        IToken ReadToken();
        IToken ReadTokenReverse();
        void GoToSnapshotStart();
    }

    /// <summary>Reads characters of a text, for lexers and parsers.</summary>
    public interface ITextBufferReader
    {
        int Offset { get; set; }
        bool IsAtEnd { get; }
        int Length { get; }
        string Text { get; }
    }

    public interface ICodeDocument
    {
        ITextSnapshot CurrentSnapshot { get; }
        ISyntaxLanguage Language { get; set; }
        object ParseData { get; }
        PropertyDictionary Properties { get; }
        ITagAggregator<T> CreateTagAggregator<T>() where T : ITag;
        bool SetText(string text);
        bool ReplaceText(TextChangeTypes type, int offset, int length, string text);
    }
}

namespace ActiproSoftware.Text.Implementation
{
    public class ClassificationType : IClassificationType
    {
        public ClassificationType(string key, string description)
        {
            Key = key;
            Description = description;
        }

        public string Key { get; }
        public string Description { get; }
    }

    internal class StringBufferReader : ITextBufferReader
    {
        public StringBufferReader(string text)
        {
            Text = text ?? "";
        }

        public string Text { get; }
        public int Offset { get; set; }
        public bool IsAtEnd => Offset >= Text.Length;
        public int Length => Text.Length;
    }

    internal class TextSnapshot : ITextSnapshot
    {
        private List<IToken> tokens;

        public TextSnapshot(ICodeDocument document, string text)
        {
            Document = document;
            Text = text ?? "";
        }

        public ICodeDocument Document { get; }
        public string Text { get; }
        // The replacement that made the next snapshot of the document, for offset tracking.
        internal TextSnapshot Next;
        internal int ChangeOffset, RemovedLength, InsertedLength;
        public int Length => Text.Length;
        public bool HasContent => Text.Length > 0;
        public TextRange TextRange => new TextRange(0, Text.Length);

        public string GetText(LineTerminator lineTerminator)
        {
            string normal = Text.Replace("\r\n", "\n");
            return lineTerminator == LineTerminator.Newline ? normal : normal.Replace("\n", "\r\n");
        }

        public ITextSnapshotReader GetReader(int offset)
        {
            return new TextSnapshotReader(this, offset);
        }

        public string GetSubstring(int offset, int length)
        {
            return Text.Substring(offset, length);
        }

        public int PositionToOffset(TextPosition position)
        {
            int offset = 0;
            for (int line = 0; line < position.Line && offset < Text.Length; line++)
            {
                int next = Text.IndexOf('\n', offset);
                offset = next < 0 ? Text.Length : next + 1;
            }
            return Math.Min(Text.Length, offset + position.Character);
        }

        public TextPosition OffsetToPosition(int offset)
        {
            offset = Math.Max(0, Math.Min(offset, Text.Length));
            int line = 0, start = 0;
            for (int i = 0; i < offset; i++)
            {
                if (Text[i] == '\n')
                {
                    line++;
                    start = i + 1;
                }
            }
            return new TextPosition(line, offset - start);
        }

        /// <summary>The snapshot's tokens, read once by the lexer of the document's language.</summary>
        internal List<IToken> Tokens
        {
            get
            {
                if (tokens != null) return tokens;
                ILexer lexer = Document?.Language?.GetService<ILexer>();
                tokens = lexer is Lexing.Implementation.DynamicLexer dynamic ? dynamic.Tokenize(Text) : Lexing.Implementation.DynamicLexer.Untokenized(Text);
                return tokens;
            }
        }
    }

    internal class TextSnapshotReader : ITextSnapshotReader
    {
        private readonly TextSnapshot snapshot;
        private int index;

        public TextSnapshotReader(TextSnapshot snapshot, int offset)
        {
            this.snapshot = snapshot;
            Offset = offset;
        }

        public IToken Token => index >= 0 && index < snapshot.Tokens.Count ? snapshot.Tokens[index] : null;
        public string TokenText => Token == null ? "" : snapshot.Text.Substring(Token.StartOffset, Token.Length);
        /// <summary>The start of the current token; setting it moves to the token holding that offset.</summary>
        public int Offset
        {
            get { return Token?.StartOffset ?? snapshot.Length; }
            set
            {
                index = snapshot.Tokens.FindIndex(t => t.StartOffset <= value && value < t.EndOffset);
                if (index < 0) index = snapshot.Tokens.Count;
            }
        }
        public bool IsAtSnapshotEnd => index >= snapshot.Tokens.Count;
        public bool IsAtSnapshotLineStart => Offset == 0 || snapshot.Text[Offset - 1] == '\n';
        public bool IsAtSnapshotLineEnd => Offset >= snapshot.Length || snapshot.Text[Offset] == '\n' || snapshot.Text[Offset] == '\r';

        public IToken ReadToken()
        {
            if (index < snapshot.Tokens.Count) index++;
            return Token;
        }

        /// <summary>Moves to the token before the current one; null at the start of the snapshot.</summary>
        public IToken ReadTokenReverse()
        {
            if (index <= 0) return null;
            index--;
            return Token;
        }

        public void GoToSnapshotStart()
        {
            index = 0;
        }
    }
}
