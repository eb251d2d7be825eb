// Stand-in for the ActiproSoftware WPF text library (main window's syntax tab and 001 TestLexer): parsing.
// The LL grammar classes keep the grammar that the language builds (terminals, non-terminals, productions
// and tree-construction nodes). Running an LL grammar is not rebuilt: the parser reads the text with the
// language's token reader and reports, as a parse error at the start, that parsing is not available here.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Parsing.Implementation;
using ActiproSoftware.Text.Parsing.LLParser;
using ActiproSoftware.Text.Tagging;
using ActiproSoftware.Text.Tagging.Implementation;

namespace ActiproSoftware.Text.Parsing
{
    public enum ParseErrorLevel
    {
        Information,
        Warning,
        Error
    }

    public interface IParseError
    {
        ParseErrorLevel Level { get; }
        string Description { get; }
        TextPositionRange PositionRange { get; }
    }

    public interface IParseErrorProvider
    {
        IEnumerable<IParseError> Errors { get; }
    }

    public interface IParseData
    {
    }

    public interface IParseRequest
    {
        ITextSnapshot Snapshot { get; }
    }

    public class ParseRequest : IParseRequest
    {
        public ParseRequest(ITextSnapshot snapshot)
        {
            Snapshot = snapshot;
        }

        public ITextSnapshot Snapshot { get; }
    }

    public interface IParser
    {
        IParseData Parse(IParseRequest request);
    }

    public interface IAstNode
    {
        string Id { get; }
        IList<IAstNode> Children { get; }
        string Value { get; }
        int? StartOffset { get; }
        int? EndOffset { get; }
        int Length { get; }
        string ToTreeString(int indent);
    }

    /// <summary>Squiggles under the parse errors of the document's parse data.</summary>
    public class ParseErrorTagger : TaggerBase<ISquiggleTag>
    {
        public ParseErrorTagger(ICodeDocument document) : base("ParseError", null, document)
        {
        }

        public override IEnumerable<TagSnapshotRange<ISquiggleTag>> GetTags(NormalizedTextSnapshotRangeCollection snapshotRanges, object parameter)
        {
            var errors = (Document.ParseData as IParseErrorProvider)?.Errors ?? Enumerable.Empty<IParseError>();
            ITextSnapshot snapshot = Document.CurrentSnapshot;
            foreach (IParseError error in errors)
            {
                int start = snapshot.PositionToOffset(error.PositionRange.StartPosition);
                int end = Math.Max(start, snapshot.PositionToOffset(error.PositionRange.EndPosition));
                yield return new TagSnapshotRange<ISquiggleTag>(new TextSnapshotRange(snapshot, start, end), new SquiggleTag { ClassificationType = ClassificationTypes.OtherError });
            }
        }
    }
}

namespace ActiproSoftware.Text.Parsing.Implementation
{
    public class ParseError : IParseError
    {
        public ParseError(ParseErrorLevel level, string description, TextPositionRange positionRange)
        {
            Level = level;
            Description = description;
            PositionRange = positionRange;
        }

        public ParseErrorLevel Level { get; }
        public string Description { get; }
        public TextPositionRange PositionRange { get; }
    }
}

namespace ActiproSoftware.Text.Parsing.LLParser
{
    public interface ILLParseData : IParseData, IParseErrorProvider
    {
        IAstNode Ast { get; }
    }

    public interface ITokenReader
    {
        IToken LookAheadToken { get; }
        IToken GetLookAheadToken(int count);
        IToken Advance();
        bool IsAtEnd { get; }
    }

    public interface IParserState
    {
        ITokenReader TokenReader { get; }
    }

    public interface IParserErrorResult
    {
    }

    public static class ParserErrorResults
    {
        public static IParserErrorResult Continue { get; } = new ErrorResult();

        private class ErrorResult : IParserErrorResult
        {
        }
    }

    public delegate void ParserCallback(IParserState state);

    public delegate IParserErrorResult ParserErrorCallback(IParserState state);

    public delegate bool ParserCanMatchCallback(IParserState state);

    public interface ITreeConstructionNode
    {
    }
}

namespace ActiproSoftware.Text.Parsing.LLParser.Implementation
{
    /// <summary>A part of a grammar production: a symbol, or terms joined by +, | and the EBNF operators.</summary>
    public class EbnfTerm
    {
        internal readonly string Kind;
        internal readonly EbnfTerm[] Parts;
        internal string Label;
        internal ParserErrorCallback ErrorCallback;
        internal ParserCallback SuccessCallback;

        internal EbnfTerm(string kind, params EbnfTerm[] parts)
        {
            Kind = kind;
            Parts = parts;
        }

        public EbnfTerm this[string label] => new EbnfTerm("label", this) { Label = label };

        public static EbnfTerm operator +(EbnfTerm a, EbnfTerm b)
        {
            return new EbnfTerm("sequence", a, b);
        }

        public static EbnfTerm operator |(EbnfTerm a, EbnfTerm b)
        {
            return new EbnfTerm("alternation", a, b);
        }

        public static EbnfTerm operator >(EbnfTerm term, ITreeConstructionNode node)
        {
            return new EbnfProduction(term, node);
        }

        public static EbnfTerm operator <(EbnfTerm term, ITreeConstructionNode node)
        {
            throw new NotSupportedException("A production is written term > tree.");
        }

        public EbnfTerm Optional()
        {
            return new EbnfTerm("optional", this);
        }

        public EbnfTerm ZeroOrMore()
        {
            return new EbnfTerm("zero-or-more", this);
        }

        public EbnfTerm SetLabel(string label)
        {
            return new EbnfTerm("label", this) { Label = label };
        }

        public EbnfTerm ToTerm()
        {
            return this;
        }

        public EbnfTerm ToProduction()
        {
            return new EbnfProduction(this, null);
        }

        public EbnfTerm OnError(ParserErrorCallback callback)
        {
            return new EbnfTerm("on-error", this) { ErrorCallback = callback };
        }

        public EbnfTerm OnSuccess(ParserCallback callback)
        {
            return new EbnfTerm("on-success", this) { SuccessCallback = callback };
        }
    }

    public class EbnfProduction : EbnfTerm
    {
        internal EbnfProduction(EbnfTerm term, ITreeConstructionNode treeConstruction) : base("production", term)
        {
            TreeConstruction = treeConstruction;
        }

        public ITreeConstructionNode TreeConstruction { get; }
    }

    public class Terminal : EbnfTerm
    {
        public Terminal(int? tokenId, string key) : base("terminal")
        {
            TokenId = tokenId;
            Key = key;
        }

        public int? TokenId { get; }
        public string Key { get; }
        public string ErrorAlias { get; set; }
    }

    public class NonTerminal : EbnfTerm
    {
        public NonTerminal(string key) : base("non-terminal")
        {
            Key = key;
        }

        public string Key { get; }
        public string ErrorAlias { get; set; }
        public EbnfTerm Production { get; set; }
        public ParserCanMatchCallback CanMatchCallback { get; set; }

        /// <summary>The can-match callback's answer, or whether the look-ahead token starts the production.</summary>
        public bool CanMatch(IParserState state)
        {
            if (CanMatchCallback != null) return CanMatchCallback(state);
            IToken next = state.TokenReader.LookAheadToken;
            return next != null && FirstTokenIds(Production, new HashSet<EbnfTerm>()).Contains(next.Id);
        }

        private static HashSet<int> FirstTokenIds(EbnfTerm term, HashSet<EbnfTerm> seen)
        {
            var ids = new HashSet<int>();
            if (term == null || !seen.Add(term)) return ids;
            switch (term)
            {
                case Terminal t:
                    if (t.TokenId.HasValue) ids.Add(t.TokenId.Value);
                    break;
                case NonTerminal n:
                    ids.UnionWith(FirstTokenIds(n.Production, seen));
                    break;
                default:
                    if (term.Kind == "sequence") ids.UnionWith(FirstTokenIds(term.Parts[0], seen));
                    else foreach (EbnfTerm part in term.Parts) ids.UnionWith(FirstTokenIds(part, seen));
                    break;
            }
            return ids;
        }
    }

    internal class TreeConstructionNode : ITreeConstructionNode
    {
        public string Kind;
        public string Value;
        public ITreeConstructionNode[] Children;
    }

    public class Grammar
    {
        public Grammar(string key)
        {
            Key = key;
        }

        public string Key { get; }
        public NonTerminal Root { get; set; }

        public static ITreeConstructionNode Ast(string value, params ITreeConstructionNode[] children)
        {
            return new TreeConstructionNode { Kind = "ast", Value = value, Children = children };
        }

        public static ITreeConstructionNode AstFrom(string label)
        {
            return new TreeConstructionNode { Kind = "from", Value = label };
        }

        public static ITreeConstructionNode AstChildFrom(string label)
        {
            return new TreeConstructionNode { Kind = "child-from", Value = label };
        }

        public static ITreeConstructionNode AstChildrenFrom(string label)
        {
            return new TreeConstructionNode { Kind = "children-from", Value = label };
        }
    }

    internal class LLParseData : ILLParseData
    {
        public IAstNode Ast { get; set; }
        public IEnumerable<IParseError> Errors { get; set; }
    }

    public abstract class LLParserBase : IParser
    {
        protected LLParserBase(Grammar grammar)
        {
            Grammar = grammar;
        }

        public Grammar Grammar { get; }

        public abstract ITokenReader CreateTokenReader(ITextBufferReader reader);

        /// <summary>Reads the tokens; running the grammar is not available here, which the parse data reports.</summary>
        public IParseData Parse(IParseRequest request)
        {
            ITokenReader tokens = CreateTokenReader(new StringBufferReader(request.Snapshot.Text));
            while (!tokens.IsAtEnd) tokens.Advance();
            var start = new TextPosition(0, 0);
            return new LLParseData
            {
                Errors = new IParseError[] { new ParseError(ParseErrorLevel.Error, "The grammar \"" + Grammar.Key + "\" cannot be run here: no LL parser is available.", new TextPositionRange(start, start)) }
            };
        }
    }

    /// <summary>Reads tokens from a text with a lexer, one look-ahead at a time.</summary>
    public class MergableTokenReader : ITokenReader
    {
        private readonly List<IToken> tokens;
        private int next;
        private readonly List<IToken> lookAhead = new List<IToken>();

        public MergableTokenReader(ITextBufferReader reader, IMergableLexer rootLexer)
        {
            tokens = rootLexer is Lexing.Implementation.DynamicLexer dynamic ? dynamic.Tokenize(reader.Text) : Lexing.Implementation.DynamicLexer.Untokenized(reader.Text);
        }

        private bool reading;

        /// <summary>At the end of the text (while a token is being read: at the end of the lexer's tokens).</summary>
        public bool IsAtEnd => next >= tokens.Count && (reading || lookAhead.Count == 0);
        public IToken LookAheadToken => GetLookAheadToken(1);

        public IToken GetLookAheadToken(int count)
        {
            while (lookAhead.Count < count && next < tokens.Count)
            {
                reading = true;
                IToken token = GetNextToken();
                reading = false;
                if (token != null) lookAhead.Add(token);
            }
            return count <= lookAhead.Count ? lookAhead[count - 1] : null;
        }

        public IToken Advance()
        {
            IToken token = LookAheadToken;
            if (lookAhead.Count > 0) lookAhead.RemoveAt(0);
            return token;
        }

        /// <summary>The lexer's next token (derived readers skip tokens here).</summary>
        protected virtual IToken GetNextToken()
        {
            return next < tokens.Count ? tokens[next++] : null;
        }
    }
}
