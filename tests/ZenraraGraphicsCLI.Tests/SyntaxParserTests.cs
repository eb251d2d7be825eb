/*
 * Runs the syntax tab's parser on short model texts and checks the tree it builds, the spans of
 * parameter names and the errors it reports. Parse sets the grammar's static parser type, loads
 * the text into a code document and parses its current snapshot. It parses through a Parser
 * subclass whose only change is a token reader built on a lexer with plain classification types.
 * Tree writes a whole tree as one bracketed string for comparison.
 */
using System.Linq;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Parsing.LLParser;
using TestLexer;
using Xunit;
using Zenrara.TestLexer;

/// <summary>
/// The syntax tab's parser (ZenraraParser over ZenraraGrammar, ZenraraTokenReader, ZenraraLanguageLexer). The
/// language's own classification types carry WPF highlighting styles, which do not load under Mono, so the
/// lexer gets plain ones.
/// </summary>
public class SyntaxParserTests
{
    private class PlainTypes : IZenraraLanguageClassificationTypeProvider
    {
        /// <summary>
        /// One shared type serves all five token kinds, since these tests check structure, not
        /// highlighting.
        /// </summary>
        private static readonly IClassificationType Plain = new ClassificationType("Plain", "Plain");
        public IClassificationType Comment => Plain;
        public IClassificationType Delimiter => Plain;
        public IClassificationType Identifier => Plain;
        public IClassificationType Number => Plain;
        public IClassificationType Operator => Plain;
    }

    private class Parser : ZenraraParser
    {
        public override ITokenReader CreateTokenReader(ITextBufferReader reader)
        {
            return new ZenraraTokenReader(reader, new ZenraraLanguageLexer(new PlainTypes()));
        }
    }

    private static ILLParseData Parse(string text)
    {
        // The parser type is static, so it is set before every parse to give each test the same
        // grammar.
        ZenraraGrammar.ParserType = ParserTypeEnum.nomeans;
        var document = new CodeDocument();
        document.SetText(text);
        return (ILLParseData)new Parser().Parse(new ParseRequest(document.CurrentSnapshot));
    }

    private static string Tree(IAstNode node)
    {
        // Each node prints its Value, followed by its children in brackets when it has any, for
        // example Covariances[x1 x2].
        return node.Value + (node.Children.Count == 0 ? "" : "[" + string.Join(" ", node.Children.Select(Tree)) + "]");
    }

    [Fact]
    public void AModelParsesIntoTheTreeTheSyntaxTabReads()
    {
        string text = "y = x1 + (b) x2 + (1) e\nx1 <> x2\nx1 (v1)";
        ILLParseData data = Parse(text);
        Assert.Empty(data.Errors);
        Assert.Equal("TheRoot[Assign[y AdditiveExpression[x1 PrefixedVariableName[(ParamName)[b] x2] PrefixedVariableName[(ParamFixedValue)[1] e]]]"
            + " Covariances[x1 x2] VariableStatement[x1 (ParamName)[v1]]]", Tree(data.Ast));
        // The parameters' spans are the text inside the parentheses, which the tab replaces by the diagram's values.
        IAstNode b = data.Ast.Children[0].Children[1].Children[1].Children[0], v1 = data.Ast.Children[2].Children[1];
        Assert.Equal("b", text.Substring(b.StartOffset.Value, b.Length));
        Assert.Equal("v1", text.Substring(v1.StartOffset.Value, v1.Length));
    }

    [Fact]
    public void AMissingTermIsOneErrorAtItsToken()
    {
        IParseError error = Parse("y = + x1").Errors.Single();
        Assert.Equal("Expected parameter specification or variable name.", error.Description);
        // Positions are zero-based line and character, so the error covers just the + at offset 4.
        Assert.Equal(new TextPosition(0, 4), error.PositionRange.StartPosition);
        Assert.Equal(new TextPosition(0, 5), error.PositionRange.EndPosition);
    }

    [Fact]
    public void AStatementCutShortAtTheLineEndKeepsTheNextStatement()
    {
        // The first statement ends at the line break, yet the covariance on the next line still
        // appears in the tree.
        ILLParseData data = Parse("y =\nx1 <> x2");
        Assert.Single(data.Errors);
        Assert.Contains("Covariances[x1 x2]", Tree(data.Ast));
    }

    [Fact]
    public void ACommentOrBlankAtTheEndIsNoError()
    {
        Assert.Empty(Parse("x1 (v1) {note} ").Errors);
    }
}
