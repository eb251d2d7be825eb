// Stand-in for the ActiproSoftware WPF text library (main window's syntax tab and 001 TestLexer): parsing.
// The LL parser reads the text with the language's token reader (past the last token it reads a document
// end, id -1) by the grammar's productions, from the root: a sequence in order; of alternatives the first
// that can start at the look-ahead token (a non-terminal's CanMatch callback decides for it, else whether its
// production can start there); an optional or repeated term while it can start (a term with an OnError
// callback at any token before the end). A term that cannot be read is a parse error at the look-ahead
// token, "Expected " and the terminal's ErrorAlias, or for alternatives the non-terminal's; an OnError
// callback then moves the reader on and parsing goes on after the term. Tree: a token is a node of its text;
// a label on a symbol (or an optional one) holds the symbol's node, on other terms a node of the term's
// nodes; a production builds its tree-construction nodes from its labels (Ast: a new node spanning the
// tokens the production read; AstFrom: the label's node; AstChildFrom: its first child; AstChildrenFrom: its
// children); a non-terminal whose production read no tree construction of its own gives a node of its
// nodes, ToProduction the term's nodes, "> null" none.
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
            return new EbnfTerm("production", this);
        }

        public EbnfTerm OnError(ParserErrorCallback callback)
        {
            return new EbnfTerm("on-error", this) { ErrorCallback = callback };
        }

        public EbnfTerm OnSuccess(ParserCallback callback)
        {
            return new EbnfTerm("on-success", this) { SuccessCallback = callback };
        }

        /// <summary>Whether the term can start at the look-ahead token.</summary>
        internal bool CanStart(IParserState state)
        {
            switch (this)
            {
                case Terminal t:
                    return state.TokenReader.LookAheadToken.Id == t.TokenId;
                case NonTerminal n:
                    return n.CanMatch(state);
            }
            if (Kind == "on-error") return !state.TokenReader.IsAtEnd;
            if (Kind == "alternation") return Parts[0].CanStart(state) || Parts[1].CanStart(state);
            if (Kind == "sequence") return Parts[0].CanStart(state) || Parts[0].Kind is "optional" or "zero-or-more" && Parts[1].CanStart(state);
            return Parts[0].CanStart(state);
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

        /// <summary>The can-match callback's answer, or whether the production can start at the look-ahead token.</summary>
        public bool CanMatch(IParserState state)
        {
            return CanMatchCallback != null ? CanMatchCallback(state) : Production.CanStart(state);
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

    internal class AstNode : IAstNode
    {
        public AstNode(string id, string value, IEnumerable<IAstNode> children)
        {
            Id = id;
            Value = value;
            Children = children.ToList();
        }

        public string Id { get; }
        public IList<IAstNode> Children { get; }
        public string Value { get; }
        public int? StartOffset { get; set; }
        public int? EndOffset { get; set; }
        public int Length => EndOffset - StartOffset ?? 0;

        public string ToTreeString(int indent)
        {
            return new string('\t', indent) + Value + Environment.NewLine + string.Concat(Children.Select(c => c.ToTreeString(indent + 1)));
        }
    }

    public abstract class LLParserBase : IParser
    {
        protected LLParserBase(Grammar grammar)
        {
            Grammar = grammar;
        }

        public Grammar Grammar { get; }

        public abstract ITokenReader CreateTokenReader(ITextBufferReader reader);

        /// <summary>Reads the text by the grammar's root production: its tree and its parse errors.</summary>
        public IParseData Parse(IParseRequest request)
        {
            var run = new Run { TokenReader = CreateTokenReader(new StringBufferReader(request.Snapshot.Text)), Snapshot = request.Snapshot };
            var data = new LLParseData { Errors = run.Errors };
            try
            {
                data.Ast = run.Match(Grammar.Root, null, null).FirstOrDefault();
            }
            catch (ParseException e)
            {
                run.Errors.Add(e.Error);
            }
            return data;
        }

        private class ParseException : Exception
        {
            public IParseError Error;
        }

        /// <summary>One parse: the token reader (the state the grammar's callbacks get), the errors and the tokens read.</summary>
        private class Run : IParserState
        {
            public ITokenReader TokenReader { get; set; }
            public ITextSnapshot Snapshot;
            public readonly List<IParseError> Errors = new List<IParseError>();
            private int read;
            private IToken last;
            private bool built;

            /// <summary>Reads the term (of the owner's production, with that production's labels) and returns its nodes.</summary>
            public List<IAstNode> Match(EbnfTerm term, NonTerminal owner, Dictionary<string, IAstNode> labels)
            {
                IToken next = TokenReader.LookAheadToken;
                int before = read;
                var nodes = new List<IAstNode>();
                switch (term)
                {
                    case Terminal t:
                        if (next.Id != t.TokenId) throw Expected(t.ErrorAlias ?? t.Key, next);
                        last = TokenReader.Advance();
                        read++;
                        nodes.Add(new AstNode(t.Key, Snapshot.Text.Substring(next.StartOffset, next.Length), new IAstNode[0]) { StartOffset = next.StartOffset, EndOffset = next.EndOffset });
                        return nodes;
                    case NonTerminal n:
                        bool outer = built;
                        built = false;
                        nodes = Match(n.Production, n, new Dictionary<string, IAstNode>());
                        if (!built) nodes = new List<IAstNode> { new AstNode(n.Key, n.Key, nodes) };
                        built = outer;
                        return nodes;
                    case EbnfProduction p:
                        labels = new Dictionary<string, IAstNode>();
                        Match(p.Parts[0], owner, labels);
                        built = true;
                        var span = new AstNode(owner.Key, null, new IAstNode[0]) { StartOffset = read > before ? next.StartOffset : (int?)null, EndOffset = read > before ? last.EndOffset : (int?)null };
                        return p.TreeConstruction == null ? nodes : Build(p.TreeConstruction, labels, span);
                }
                switch (term.Kind)
                {
                    case "sequence":
                        nodes.AddRange(Match(term.Parts[0], owner, labels));
                        nodes.AddRange(Match(term.Parts[1], owner, labels));
                        break;
                    case "alternation":
                        EbnfTerm alternative = term.Parts.FirstOrDefault(part => part.CanStart(this));
                        if (alternative == null) throw Expected(owner.ErrorAlias ?? owner.Key, next);
                        return Match(alternative, owner, labels);
                    case "optional":
                        if (term.Parts[0].CanStart(this)) return Match(term.Parts[0], owner, labels);
                        break;
                    case "zero-or-more":
                        while (term.Parts[0].CanStart(this)) nodes.AddRange(Match(term.Parts[0], owner, labels));
                        break;
                    case "label":
                        nodes = Match(term.Parts[0], owner, labels);
                        labels[term.Label] = term.Parts[0].Kind is "terminal" or "non-terminal" or "optional" ? nodes.FirstOrDefault() : new AstNode(owner.Key, term.Label, nodes);
                        break;
                    case "on-error":
                        try
                        {
                            return Match(term.Parts[0], owner, labels);
                        }
                        catch (ParseException e)
                        {
                            Errors.Add(e.Error);
                            term.ErrorCallback(this);
                        }
                        break;
                    case "on-success":
                        int errors = Errors.Count;
                        nodes = Match(term.Parts[0], owner, labels);
                        if (Errors.Count == errors) term.SuccessCallback(this);
                        break;
                    default:
                        return Match(term.Parts[0], owner, labels);
                }
                return nodes;
            }

            /// <summary>The nodes of a tree-construction node; a new node takes the span's id and offsets.</summary>
            private static List<IAstNode> Build(ITreeConstructionNode tree, Dictionary<string, IAstNode> labels, AstNode span)
            {
                var node = (TreeConstructionNode)tree;
                if (node.Kind == "ast") return new List<IAstNode> { new AstNode(span.Id, node.Value, node.Children.SelectMany(c => Build(c, labels, span))) { StartOffset = span.StartOffset, EndOffset = span.EndOffset } };
                labels.TryGetValue(node.Value, out IAstNode labelled);
                if (labelled == null) return new List<IAstNode>();
                if (node.Kind == "from") return new List<IAstNode> { labelled };
                return labelled.Children.Take(node.Kind == "child-from" ? 1 : labelled.Children.Count).ToList();
            }

            private ParseException Expected(string what, IToken at)
            {
                var range = new TextPositionRange(Snapshot.OffsetToPosition(at.StartOffset), Snapshot.OffsetToPosition(at.EndOffset));
                return new ParseException { Error = new ParseError(ParseErrorLevel.Error, "Expected " + what + ".", range) };
            }
        }
    }

    /// <summary>Reads tokens from a text with a lexer, one look-ahead at a time; past the last token, the document end (id -1).</summary>
    public class MergableTokenReader : ITokenReader
    {
        private readonly List<IToken> tokens;
        private int next;
        private readonly List<IToken> lookAhead = new List<IToken>();
        private readonly IToken end;

        public MergableTokenReader(ITextBufferReader reader, IMergableLexer rootLexer)
        {
            tokens = rootLexer is Lexing.Implementation.DynamicLexer dynamic ? dynamic.Tokenize(reader.Text) : Lexing.Implementation.DynamicLexer.Untokenized(reader.Text);
            end = new Lexing.Implementation.Token { Id = -1, Key = "DocumentEnd", StartOffset = reader.Text.Length, EndOffset = reader.Text.Length };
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
            return count <= lookAhead.Count ? lookAhead[count - 1] : end;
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
