namespace Zenrara.TestLexer
{
	/// <summary>
	/// The token kinds the completion code (SyntaxCompletion) reads, as ids of this language's lexer
	/// (ZenraraLanguageTokenId). MEANS is the dependency arrow, which the completion reads as "=".
	/// START and QUOTEDVARIABLE name tokens this lexer does not make, so their ids are none of its ids.
	/// </summary>
	internal enum Tokens
	{
		WHITESPACE = ATID.Whitespace,
		SEMICOLON = ATID.SemiColon,
		OPENPAREN = ATID.OpenParenthesis,
		CLOSEPAREN = ATID.CloseParenthesis,
		ATVARIABLE = ATID.Identifier,
		FLOAT = ATID.RealNumber,
		NUMBER = ATID.IntegerNumber,
		PLUS = ATID.Addition,
		EQUAL = ATID.Assignment,
		MEANS = ATID.Dependency,
		COMMENT = ATID.SingleLineCommentText,
		START = -2,
		QUOTEDVARIABLE = -3,
	}
}
