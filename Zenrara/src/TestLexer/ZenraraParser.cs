using ActiproSoftware.Text;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Text.Parsing.LLParser;
using ActiproSoftware.Text.Parsing.LLParser.Implementation;
using TestLexer;

using Zenrara;

namespace Zenrara.TestLexer
{
    /// <summary>
    /// Represents a parser for the Zenrara Language language.
    /// </summary>
    internal class ZenraraParser : LLParserBase
    {
		/// <summary>
		/// Initializes a new instance of the <see cref="ZenraraParser" /> class.
		/// </summary>
		public ZenraraParser() : this(new ZenraraGrammar())
		{
		}
		
		/// <summary>
		/// Initializes a new instance of the <see cref="ZenraraParser" /> class.
		/// </summary>
		/// <param name="grammar">The grammar to use.</param>
		public ZenraraParser(ZenraraGrammar grammar) : base(grammar)
		{
		}
		
		/// <summary>
		/// Creates a new token reader.
		/// </summary>
		/// <param name="reader">An <see cref="ITextBufferReader" /> for the text buffer source.</param>
		/// <returns>An <see cref="ITokenReader" />.</returns>
		public override ITokenReader CreateTokenReader(ITextBufferReader reader)
		{
            // Each call builds a new lexer and classification type provider, so no lexer instance
            // is shared with the one the language registers, nor between two token readers.
            return new ZenraraTokenReader(reader, new ZenraraLanguageLexer(new ZenraraLanguageClassificationTypeProvider()));
		}
    }
}
