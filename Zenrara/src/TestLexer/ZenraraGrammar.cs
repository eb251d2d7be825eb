/*
 * Defines an LL grammar for a small modelling language whose statements end with a semicolon, a
 * line break, a single-line comment or the end of the document. The constructor first creates
 * terminals bound to lexer token ids, then the non-terminals, and only then sets their productions
 * and the tree nodes each one builds, because productions refer to one another. Where several
 * alternatives begin with the same token, CanMatch callbacks look one token further ahead to
 * choose a branch. Two productions take a different shape depending on a flag that is read once,
 * during construction. When a statement fails to parse, recovery skips ahead to the next delimiter
 * so that the root loop can carry on.
 */
using ActiproSoftware.Text.Parsing.LLParser;
using ActiproSoftware.Text.Parsing.LLParser.Implementation;

namespace Zenrara.TestLexer
{
	/// <summary>
	/// All rules are built in the constructor; the two instance fields keep the statement and
	/// delimiter non-terminals so that the error recovery callback can test them later.
	/// </summary>
	internal class ZenraraGrammar : Grammar
	{
		internal static ParserTypeEnum ParserType;

		/// <summary>
		/// These constants repeat the labels passed to Grammar.Ast in the constructor, so code
		/// reading the tree can compare node names against them; changing one without the other
		/// makes them disagree.
		/// </summary>
		internal const string STATEMENT_ASSIGN = "Assign";

		internal const string STATEMENT_VARIABLE = "VariableStatement";

		internal const string STATEMENT_COVARIANCES = "Covariances";

		/// <summary>
		/// Matches the node label emitted for empty parentheses "()" in the parameter specification
		/// rule.
		/// </summary>
		internal const string PARAM_FREE = "(ParamEmptyParen)";

		internal const string PARAM_NAME = "(ParamName)";

		internal const string PARAM_NAMEANDSTARTVALUE = "(ParamNameAndStartValue)";

		internal const string PARAM_FIXEDVALUE = "(ParamFixedValue)";

		internal const string PARAM_STARTVALUE = "(ParamStartValue)";

		internal const string AST_ADDITIVE_EXPRESSION_WITH_INTERCEPT = "AdditiveExpressionWithIntercept";

		internal const string AST_ADDITIVE_EXPRESSION = "AdditiveExpression";

		internal const string AST_PREFIXED_VARIABLE_NAME = "PrefixedVariableName";

		/// <summary>
		/// Held in a field as well as wired into the root production.
		/// </summary>
		private readonly NonTerminal statement;

		/// <summary>
		/// Used by AdvanceToStatement to find a point where parsing can resume.
		/// </summary>
		private readonly NonTerminal statementDelimiter;

		public ZenraraGrammar() : base("Simple")
		{
			// Each terminal pairs a lexer token id with a name; the id must equal the id the lexer
			// emits, and ErrorAlias gives the text used for that token in error messages.
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal addition = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(14), "Addition");
			addition.ErrorAlias = "'+'";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal assignment = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(15), "Assignment");
			assignment.ErrorAlias = "'='";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal dependency = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(16), "Dependency");
			dependency.ErrorAlias = "<-";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal covariance = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(9), "Covariance");
			covariance.ErrorAlias = "<>";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal comma = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(4), "Comma");
			comma.ErrorAlias = ",";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal asterisk = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(2), "Asterisk");
			asterisk.ErrorAlias = "*";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal closeParenthesis = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(7), "CloseParenthesis");
			closeParenthesis.ErrorAlias = "')'";
			// ParameterName and VariableName share token id 8, so the lexer produces one kind of
			// name token and its position in the grammar decides which of the two it is; every
			// lookahead callback below tests id 8 for a name.
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal parameterName = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(8), "ParameterName");
			parameterName.ErrorAlias = "parameter name";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal variableName = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(8), "VariableName");
			variableName.ErrorAlias = "variable name";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal integerNumber = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(11), "IntegerNumber");
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal realNumber = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(10), "RealNumber");
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal openParenthesis = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(6), "OpenParenthesis");
			openParenthesis.ErrorAlias = "'('";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal colon = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(12), "AColon");
			colon.ErrorAlias = "':'";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal questionMark = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(13), "AQuestionMark");
			questionMark.ErrorAlias = "'?'";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal lineTerminator = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(3), "LineTerminator");
			lineTerminator.ErrorAlias = "[Enter]";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal semiColon = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(5), "SemiColon");
			semiColon.ErrorAlias = "semicolon (;)";
			// Id -1 stands for the end of the input, so a statement on the last line needs no
			// trailing delimiter.
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal documentEnd = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(-1), "DocumentEnd");
			documentEnd.ErrorAlias = "end-of-document";
			// Listed among the statement delimiters, so a comment can end a statement just as a
			// line break does.
			ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal singleLineComment = new ActiproSoftware.Text.Parsing.LLParser.Implementation.Terminal(new int?(18), "SingleLineCommentStartDelimiter");
			base.Root = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("CompilationUnit");
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal statementNonTerminal = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("Statement");
			statementNonTerminal.ErrorAlias = "statement";
			this.statement = statementNonTerminal;
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal emptyStatement = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("EmptyStatement");
			emptyStatement.ErrorAlias = "empty statement";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal assignmentStatement = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("AssignmentStatement");
			assignmentStatement.ErrorAlias = "assignment statement";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal covarianceStatement = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("CovarianceStatement");
			covarianceStatement.ErrorAlias = "covariance statement";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal variableStatement = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("VariableStatement");
			variableStatement.ErrorAlias = "variable statement";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal expression = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("Expression");
			expression.ErrorAlias = "expression";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal equalityExpression = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("EqualityExpression");
			equalityExpression.ErrorAlias = "equality expression";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal additiveExpression = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("AdditiveExpression");
			additiveExpression.ErrorAlias = "additive expression";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal primaryExpression = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("PrimaryExpression");
			primaryExpression.ErrorAlias = "parameter specification or variable name";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal parameterSpecification = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("ParameterSpecification");
			parameterSpecification.ErrorAlias = "parameter specification";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal prefixedVariableName = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("PrefixedVariableName");
			prefixedVariableName.ErrorAlias = "parameter specification followed by variable name";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal statementDelimiterNonTerminal = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("StatementDelimiter");
			statementDelimiterNonTerminal.ErrorAlias = "semicolon (;) or end-of-line";
			this.statementDelimiter = statementDelimiterNonTerminal;
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal statementDelimiterOrDocumentEnd = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("StatementDelimiterOrDocumentEnd");
			statementDelimiterOrDocumentEnd.ErrorAlias = "semicolon (;) or end-of-line or end-of-document";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal number = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("Number");
			number.ErrorAlias = "number";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal paramNameAndStartValue = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("ParamNameAndStartValue");
			paramNameAndStartValue.ErrorAlias = "ParamNameAndStartValue";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal fixedValue = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("FixedValue");
			fixedValue.ErrorAlias = "fixed value";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal startValue = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("StartValue");
			startValue.ErrorAlias = "start value";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal altParameterName = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("AltParameterName");
			altParameterName.ErrorAlias = "alt parameter name";
			ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal emptyParen = new ActiproSoftware.Text.Parsing.LLParser.Implementation.NonTerminal("emptyParen");
			// The trailing "> null" here and in the delimiter rules keeps delimiter tokens out of
			// the tree.
			statementDelimiterOrDocumentEnd.Production = (this.statementDelimiter | documentEnd > null);
			this.statementDelimiter.Production = (semiColon | lineTerminator | singleLineComment > null);
			// The root matches zero or more statements and places each statement's node directly
			// under one TheRoot node; empty statements produce no node. Any failure inside a
			// statement goes to AdvanceToStatement instead of ending the whole parse.
			base.Root.Production = (this.statement.OnError(new ParserErrorCallback(this.AdvanceToStatement)).OnSuccess(new ParserCallback(this.OnSuccessX)).ZeroOrMore().SetLabel("aa") > Grammar.Ast("TheRoot", new ITreeConstructionNode[]
			{
				Grammar.AstChildrenFrom("aa")
			}));
			// An empty statement begins with a delimiter, while the other three all begin with a
			// name token, so the assignment and covariance callbacks decide between them. The
			// variable statement has no callback and is reached when neither callback matches. For
			// example, "x = y" is an assignment, "x <> y" and "x y" are covariances, and "x (1)"
			// is a variable statement.
			this.statement.Production = (emptyStatement | assignmentStatement | covarianceStatement | variableStatement).SetLabel("aa") > Grammar.AstChildFrom("aa");
			emptyStatement.Production = this.statementDelimiter > null;
			// Both "=" and "<-" produce the same Assign node holding the left name and the right
			// expression; the node does not record which operator was used.
			assignmentStatement.Production = (variableName["aa"] + (assignment | dependency) + expression["bb"] + statementDelimiterOrDocumentEnd > Grammar.Ast("Assign", new ITreeConstructionNode[]
			{
				Grammar.AstFrom("aa"),
				Grammar.AstFrom("bb")
			}));
			assignmentStatement.CanMatchCallback = new ParserCanMatchCallback(this.CanMatchAssignmentStatement);
			// The optional parameter specification is placed first among the node's children,
			// ahead of the two names. The "<>" is optional, so two names next to each other also
			// form a covariance.
			covarianceStatement.Production = (variableName["aa"] + covariance.Optional() + variableName["bb"] + parameterSpecification.Optional().SetLabel("cc") + statementDelimiterOrDocumentEnd > Grammar.Ast("Covariances", new ITreeConstructionNode[]
			{
				Grammar.AstFrom("cc"),
				Grammar.AstFrom("aa"),
				Grammar.AstFrom("bb")
			}));
			covarianceStatement.CanMatchCallback = new ParserCanMatchCallback(this.CanMatchCovarianceStatement);
			// The flag is read only here, so changing it later has no effect on a grammar that has
			// already been built.
			if (SyntaxCompletion.MeansAndIntercepts())
			{
				// With the flag set, a variable may carry two parameter specifications separated
				// by a comma, such as "x (1), (2)". The comma group is optional as a whole, so the
				// line has either two specifications or none.
				variableStatement.Production = (variableName["xidentifier"] + (parameterSpecification["xparenexp"] + comma + parameterSpecification["xparenexp2"]).Optional() + statementDelimiterOrDocumentEnd > Grammar.Ast("VariableStatement", new ITreeConstructionNode[]
				{
					Grammar.AstFrom("xidentifier"),
					Grammar.AstFrom("xparenexp"),
					Grammar.AstFrom("xparenexp2")
				}));
			}
			else
			{
				// Without the flag, at most one parameter specification follows the variable name.
				variableStatement.Production = (variableName["xidentifier"] + parameterSpecification["xparenexp"].Optional() + statementDelimiterOrDocumentEnd > Grammar.Ast("VariableStatement", new ITreeConstructionNode[]
				{
					Grammar.AstFrom("xidentifier"),
					Grammar.AstFrom("xparenexp")
				}));
			}
			if (SyntaxCompletion.MeansAndIntercepts())
			{
				// With the flag set, every expression must begin with a parameter specification
				// followed by "+", as in "y = (a) + (b) x". A plain "y = x" therefore fails as an
				// assignment.
				expression.Production = (parameterSpecification["ps"] + addition + additiveExpression["ae"] > Grammar.Ast("AdditiveExpressionWithIntercept", new ITreeConstructionNode[]
				{
					Grammar.AstFrom("ps"),
					Grammar.AstFrom("ae")
				}));
			}
			else
			{
				// Without the flag, the expression passes the additive expression's node up
				// unchanged.
				expression.Production = (additiveExpression.ToTerm().ToProduction().SetLabel("aa") > Grammar.AstChildFrom("aa"));
			}
			// The rule is right-recursive, and AstChildrenFrom lifts the children of the nested
			// AdditiveExpression. As a result, "a + b + c" yields one AdditiveExpression with
			// three items rather than nested nodes. Because "+" is optional, "a b" also forms a
			// sum.
			additiveExpression.Production = (primaryExpression["aa"] + (addition.Optional() + additiveExpression["bb"]).Optional() > Grammar.Ast("AdditiveExpression", new ITreeConstructionNode[]
			{
				Grammar.AstChildFrom("aa"),
				Grammar.AstChildrenFrom("bb")
			}));
			// The prefixed form begins with "(", while a bare variable name begins with a name
			// token, so the first token is enough to choose between them.
			primaryExpression.Production = (prefixedVariableName | variableName.ToTerm().ToProduction());
			// The "*" is optional and is not kept in the tree, so "(0.5) * x" and "(0.5) x" build
			// the same node.
			prefixedVariableName.Production = (parameterSpecification["aa"] + asterisk.Optional() + variableName["bb"] > Grammar.Ast("PrefixedVariableName", new ITreeConstructionNode[]
			{
				Grammar.AstFrom("aa"),
				Grammar.AstFrom("bb")
			}));
			// Empty parentheses are tried first and produce a node with no children; otherwise the
			// parentheses are dropped and only the inner node is kept. Inside them, "(1.5?)" is a
			// start value, "(b:2)" a name with a start value, "(3)" a fixed value, and "(b)" a
			// name alone.
			parameterSpecification.Production = (emptyParen > Grammar.Ast("(ParamEmptyParen)", new ITreeConstructionNode[0]) | (openParenthesis + (startValue | paramNameAndStartValue | fixedValue | altParameterName).SetLabel("stst") + closeParenthesis > Grammar.AstChildFrom("stst")));
			emptyParen.Production = openParenthesis + closeParenthesis;
			// Without this check, emptyParen would take every "(" it sees and shadow the other
			// branch.
			emptyParen.CanMatchCallback = new ParserCanMatchCallback(this.CanMatchEmptyParen);
			altParameterName.Production = (parameterName["aa"] > Grammar.Ast("(ParamName)", new ITreeConstructionNode[]
			{
				Grammar.AstFrom("aa")
			}));
			// AstChildFrom on "bb" passes the number's own token up in place of a Number wrapper
			// node.
			paramNameAndStartValue.Production = (parameterName["aa"] + colon + number["bb"] > Grammar.Ast("(ParamNameAndStartValue)", new ITreeConstructionNode[]
			{
				Grammar.AstFrom("aa"),
				Grammar.AstChildFrom("bb")
			}));
			// A name followed by ":" selects this branch; a name without a colon falls through to
			// altParameterName.
			paramNameAndStartValue.CanMatchCallback = new ParserCanMatchCallback(this.CanMatchSingleNameWithStartValue);
			fixedValue.Production = (number["aa"] > Grammar.Ast("(ParamFixedValue)", new ITreeConstructionNode[]
			{
				Grammar.AstChildFrom("aa")
			}));
			startValue.Production = (number["aa"] + questionMark > Grammar.Ast("(ParamStartValue)", new ITreeConstructionNode[]
			{
				Grammar.AstChildFrom("aa")
			}));
			// A number followed by "?" selects this branch; a number on its own falls through to
			// fixedValue.
			startValue.CanMatchCallback = new ParserCanMatchCallback(this.CanMatchStartValue);
			// Integer and real literals are treated alike wherever a number is expected.
			number.Production = (integerNumber | realNumber);
		}

		/// <summary>
		/// Checks that the next token is a name and the token after it is "=" (15) or "&lt;-" (16).
		/// </summary>
		private bool CanMatchAssignmentStatement(IParserState state)
		{
			return state.TokenReader.LookAheadToken.Id == 8 && (state.TokenReader.GetLookAheadToken(2).Id == 15 || state.TokenReader.GetLookAheadToken(2).Id == 16);
		}

		/// <summary>
		/// Checks for a name followed by either "&lt;&gt;" (9) or a second name.
		/// </summary>
		private bool CanMatchCovarianceStatement(IParserState state)
		{
			return state.TokenReader.LookAheadToken.Id == 8 && (state.TokenReader.GetLookAheadToken(2).Id == 9 || state.TokenReader.GetLookAheadToken(2).Id == 8);
		}

		/// <summary>
		/// Checks for a name followed by ":" (12).
		/// </summary>
		private bool CanMatchSingleNameWithStartValue(IParserState state)
		{
			return state.TokenReader.LookAheadToken.Id == 8 && state.TokenReader.GetLookAheadToken(2).Id == 12;
		}

		/// <summary>
		/// Checks for an integer (11) or a real (10) followed by "?" (13).
		/// </summary>
		private bool CanMatchStartValue(IParserState state)
		{
			return (state.TokenReader.LookAheadToken.Id == 11 || state.TokenReader.LookAheadToken.Id == 10) && state.TokenReader.GetLookAheadToken(2).Id == 13;
		}

		/// <summary>
		/// Checks for "(" (6) immediately followed by ")" (7).
		/// </summary>
		private bool CanMatchEmptyParen(IParserState state)
		{
			return state.TokenReader.LookAheadToken.Id == 6 && state.TokenReader.GetLookAheadToken(2).Id == 7 && state.TokenReader.GetLookAheadToken(2).Id == 7;
		}

		private void OnSuccessX(IParserState state)
		{
		}

		/// <summary>
		/// Called when a statement fails. It skips tokens until a delimiter is next or the input
		/// ends, then returns Continue so that the root's ZeroOrMore loop resumes. For example, if
		/// "x = = y;" fails inside its expression, the remaining tokens are dropped up to the ";",
		/// which the root then reads as an empty statement.
		/// </summary>
		private IParserErrorResult AdvanceToStatement(IParserState state)
		{
			// Advance once before scanning unless the token that failed is a delimiter, so
			// recovery moves forward while a delimiter is kept for the root loop, which reads it
			// as an empty statement and so cannot repeat the error at the same spot.
			if (!this.statementDelimiter.CanMatch(state))
			{
				state.TokenReader.Advance();
			}
			while (!state.TokenReader.IsAtEnd)
			{
				// The delimiter is left unconsumed so that the next statement, an empty one,
				// consumes it.
				if (this.statementDelimiter.CanMatch(state))
				{
					return ParserErrorResults.Continue;
				}
				state.TokenReader.Advance();
			}
			// Once the input is exhausted there is nothing left to skip, and the root loop
			// finishes on the document end.
			return ParserErrorResults.Continue;
		}
	}
}
