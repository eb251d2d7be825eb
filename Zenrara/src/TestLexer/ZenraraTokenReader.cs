using ActiproSoftware.Text;
using ActiproSoftware.Text.Parsing.LLParser.Implementation;
using ActiproSoftware.Text.Lexing;

namespace Zenrara.TestLexer
{
    /// <summary>
    /// Reads tokens, skipping the token kinds that the parser ignores.
    /// </summary>
    public class ZenraraTokenReader : MergableTokenReader
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ZenraraTokenReader"/> class.
        /// </summary>
        /// <param name="reader">The <see cref="ITextBufferReader"/> to read from.</param>
        /// <param name="rootLexer">The <see cref="IMergableLexer"/> used to generate the tokens.</param>
        public ZenraraTokenReader(ITextBufferReader reader, IMergableLexer rootLexer) : base(reader, rootLexer)
        {
        }

        /// <summary>
        /// Returns the next token to read, skipping ignored tokens until the end is reached.
        /// </summary>
        /// <returns>The next token.</returns>
        protected override IToken GetNextToken()
        {
            IToken nextToken = base.GetNextToken();
            
            while (nextToken != null)
            {
                // Tokens with the ids listed below are skipped and never reach the parser; an id
                // added here is hidden from the grammar as well.
                switch (nextToken.Id)
                {
                    case 1:
                    case 17:
                    case 19:
                    case 20:
                    case 21:
                    case 22:
                    case 23:
                        nextToken = base.GetNextToken();
                        break;
                    default:
                        return nextToken;
                }
            }

            // Only skipped tokens were left: none (null) is returned.
            return nextToken;
        }        
    }    
}
