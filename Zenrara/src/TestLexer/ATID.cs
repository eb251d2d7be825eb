/*
 * Token id constants that the statement scanner in CompletionSymbolLists compares with the
 * reader's token Id to keep, drop or rewrite tokens, so each value here must equal the id the
 * lexer gives that token.
 */
#pragma warning disable IDE1006 // Naming Styles
namespace Zenrara.TestLexer
{
	#region Lexer1_ATID
	class ATID
	{
		/// <summary>
		/// The largest value is 23, below the 101 and 102 that CompletionSymbolLists uses for its
		/// rewritten tokens, so the two sets cannot be confused.
		/// </summary>
		internal const int AColon = 12;
		internal const int Addition = 14;
		internal const int AQuestionMark = 13;
		internal const int Assignment = 15;
		internal const int Asterisk = 2;
		internal const int CloseParenthesis = 7;
		internal const int Comma = 4;
		internal const int Covariance = 9;
		internal const int Dependency = 16;
		internal const int DocumentEnd = -1;
		internal const int Identifier = 8;
		internal const int IntegerNumber = 11;
		internal const int LineTerminator = 3;
		internal const int MultiLineCommentEndDelimiter = 22;
		internal const int MultiLineCommentLineTerminator = 23;
		internal const int MultiLineCommentStartDelimiter = 21;
		internal const int MultiLineCommentText = 20;
		internal const int OpenParenthesis = 6;
		internal const int RealNumber = 10;
		internal const int SemiColon = 5;
		internal const int SingleLineCommentEndDelimiter = 19;
		internal const int SingleLineCommentStartDelimiter = 18;
		internal const int SingleLineCommentText = 17;
		internal const int Whitespace = 1;
	}
	#endregion
}
#pragma warning restore IDE1006 // Naming Styles
