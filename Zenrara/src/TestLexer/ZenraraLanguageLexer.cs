/*
 * Configures a dynamic lexer for the Zenrara language entirely in its constructor. It registers
 * two comment states beside the default state, then fills each state with pattern groups that map
 * matched text to a token id from ZenraraLanguageTokenId and, for most groups, to a classification
 * type taken from the injected provider. The companion ZenraraLanguageLexicalStateId class numbers
 * the three states and turns an id back into a key or description by reflecting over its own
 * constants. Text in the default state enters a comment state when that state's scope start
 * pattern matches, and leaves it when the end pattern matches.
 */
namespace TestLexer
{
	using System;
	
	// ZenraraLanguageLexer
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("LanguageDesigner", "18.1.672.0")]
	public class ZenraraLanguageLexer : global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexer
	{
		/// <summary>
		/// Takes the classification provider whose Delimiter, Identifier, Operator, Number and
		/// Comment types are assigned to the groups below; the provider is read here and kept in no
		/// field of this class.
		/// </summary>
		public ZenraraLanguageLexer(IZenraraLanguageClassificationTypeProvider classificationTypeProvider) : 
				base()
		{
			// A null provider is rejected before any state is built, because nearly every group
			// below reads a classification type from it.
			if (object.ReferenceEquals(classificationTypeProvider, null))
				throw new global::System.ArgumentNullException("classificationTypeProvider");
			// The collection already holds the default state under the key Default, which the code
			// below relies on when it indexes states["Default"] without adding it.
			global::ActiproSoftware.Text.Utility.IKeyedObservableCollection<global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalState> states = this.LexicalStates;
			((global::ActiproSoftware.Text.Lexing.Implementation.LexicalStateBase)(this.DefaultLexicalState)).Id = 1;
			
			// Define the lexical states
			states.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalState(ZenraraLanguageLexicalStateId.SingleLineComment, "SingleLineComment"));
			// State ids must match ZenraraLanguageLexicalStateId (Default 1, SingleLineComment 2,
			// MultiLineComment 3), because ContainsId only accepts 1 to 3.
			states.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalState(ZenraraLanguageLexicalStateId.MultiLineComment, "MultiLineComment"));
			
			// Lexical state: Default
			global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalState state = null;
			// The state, scope and patternGroup variables are reused for every block below, and
			// each block overwrites patternGroup with a new group, so a group must be added to its
			// state or scope before the next block starts or it is lost.
			global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalScope scope = null;
			global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup patternGroup = null;
			state = states["Default"];
			// Listing both comment states as children is what lets the Default state switch into
			// them when a comment start delimiter is found.
			state.ChildLexicalStates.Add(states["SingleLineComment"]);
			state.ChildLexicalStates.Add(states["MultiLineComment"]);
			
			// Whitespace
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.TokenMatch, "Whitespace", null);
			// Whitespace gets a token id but a null classification type, so it receives no
			// classification.
			patternGroup.TokenId = ZenraraLanguageTokenId.Whitespace;
			// These two patterns let a newline match as whitespace together with a directly
			// following tab or space-separator character, for example the first two characters of
			// \n\tx.
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"\n\t"));
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"\n\p{Zs}"));
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"{Whitespace}+"));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// Asterisk
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.Pattern, "Asterisk", classificationTypeProvider.Delimiter);
			patternGroup.TokenId = ZenraraLanguageTokenId.Asterisk;
			// Pattern-type groups here hold plain strings, with *, (, ), ? and + unescaped, while
			// the TokenMatch groups use escapes, character classes and macros such as {Digit}.
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"*"));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// LineTerminator
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.TokenMatch, "LineTerminator", classificationTypeProvider.Delimiter);
			patternGroup.TokenId = ZenraraLanguageTokenId.LineTerminator;
			// LineTerminator is classified as a delimiter, in line with
			// IsDelimiterClassificationType, whose Asterisk-to-CloseParenthesis range includes
			// this id.
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"{LineTerminator}"));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// Comma
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.Pattern, "Comma", classificationTypeProvider.Delimiter);
			patternGroup.TokenId = ZenraraLanguageTokenId.Comma;
			// The comma is also the decimal separator in the second RealNumber pattern, so text
			// such as 3,25 can match there as a single number.
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@","));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// SemiColon
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.Pattern, "SemiColon", classificationTypeProvider.Delimiter);
			patternGroup.TokenId = ZenraraLanguageTokenId.SemiColon;
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@";"));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// OpenParenthesis
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.Pattern, "OpenParenthesis", classificationTypeProvider.Delimiter);
			patternGroup.TokenId = ZenraraLanguageTokenId.OpenParenthesis;
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"("));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// CloseParenthesis
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.Pattern, "CloseParenthesis", classificationTypeProvider.Delimiter);
			patternGroup.TokenId = ZenraraLanguageTokenId.CloseParenthesis;
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@")"));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// Identifier
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.TokenMatch, "Identifier", classificationTypeProvider.Identifier);
			patternGroup.TokenId = ZenraraLanguageTokenId.Identifier;
			patternGroup.CaseSensitivity = ActiproSoftware.Text.CaseSensitivity.Insensitive;
			// An identifier starts with an underscore, @, #, $ or a letter and continues with word
			// characters, dots, @, # or $, so $cfg.item2 is one token, while 2item cannot begin
			// one because no digit may start it.
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"(_ | @ | # | \$ | {Alpha})({Word}|\.|@|#|\$)*"));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// Covariance
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.Pattern, "Covariance", classificationTypeProvider.Operator);
			patternGroup.TokenId = ZenraraLanguageTokenId.Covariance;
			// The <> here and the <- of Dependency below share a leading <, and no group matches a
			// lone <.
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"<>"));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// RealNumber
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.TokenMatch, "RealNumber", classificationTypeProvider.Number);
			patternGroup.TokenId = ZenraraLanguageTokenId.RealNumber;
			// The lookahead requires a non-word character or the end of text after the number, so
			// in 12abc the 12 is not a number token, while in 12) it is.
			patternGroup.LookAheadPattern = @"{NonWord}|\z";
			// {Digit}* lets the part before the dot be empty, so .5 and -.5 match, but 5. does not
			// because at least one digit must follow the dot; the optional exponent accepts forms
			// such as 1.5e-3.
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"[-]?{Digit}* \. {Digit}+ ([Ee] [\+\-]? {Digit}+)?"));
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"[-]?{Digit}* \, {Digit}+ ([Ee] [\+\-]? {Digit}+)?"));
			// This third form covers an exponent with no fraction, for example 2E8 or -3e+2.
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"[-]?{Digit}+ [Ee] [\+\-]? {Digit}+"));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// IntegerNumber
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.TokenMatch, "IntegerNumber", classificationTypeProvider.Number);
			patternGroup.TokenId = ZenraraLanguageTokenId.IntegerNumber;
			patternGroup.LookAheadPattern = @"{NonWord}|\z";
			// RealNumber is added before this group; for 1.5 this pattern alone would still accept
			// the 1, since the dot after it satisfies the non-word lookahead. The minus is part of
			// the literal, so -7 is one token.
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"[-]?{Digit}+"));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// AColon
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.Pattern, "AColon", classificationTypeProvider.Delimiter);
			patternGroup.TokenId = ZenraraLanguageTokenId.AColon;
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@":"));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// AQuestionMark
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.Pattern, "AQuestionMark", classificationTypeProvider.Delimiter);
			patternGroup.TokenId = ZenraraLanguageTokenId.AQuestionMark;
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"?"));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// Addition
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.Pattern, "Addition", classificationTypeProvider.Operator);
			patternGroup.TokenId = ZenraraLanguageTokenId.Addition;
			// Addition is the only arithmetic operator group; a minus sign appears only as the
			// optional sign of a number or inside <-.
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"+"));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// Assignment
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.Pattern, "Assignment", classificationTypeProvider.Operator);
			patternGroup.TokenId = ZenraraLanguageTokenId.Assignment;
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"="));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// Dependency
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.Pattern, "Dependency", classificationTypeProvider.Operator);
			patternGroup.TokenId = ZenraraLanguageTokenId.Dependency;
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"<-"));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// Lexical state: SingleLineComment
			state = states["SingleLineComment"];
			// Text in this state that no group below matches takes these defaults, so it is still
			// reported as single-line comment text.
			state.DefaultClassificationType = classificationTypeProvider.Comment;
			state.DefaultTokenId = ZenraraLanguageTokenId.SingleLineCommentText;
			state.DefaultTokenKey = "SingleLineCommentText";
			// The scope supplies the start and end delimiters that move lexing into and out of
			// this state; the state's own group list holds only the body pattern.
			scope = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalScope();
			state.LexicalScopes.Add(scope);
			
			// SingleLineCommentStartDelimiter
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.Pattern, "SingleLineCommentStartDelimiter", null);
			patternGroup.TokenId = ZenraraLanguageTokenId.SingleLineCommentStartDelimiter;
			// A comment opens only with this exact run of # characters followed by //; a shorter
			// run of # is no comment start and can instead begin an identifier in the Default
			// state.
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"#######################################//"));
			scope.StartLexicalPatternGroup = patternGroup;
			
			// SingleLineCommentEndDelimiter
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.TokenMatch, "SingleLineCommentEndDelimiter", null);
			patternGroup.TokenId = ZenraraLanguageTokenId.SingleLineCommentEndDelimiter;
			// The comment ends at the newline, which is matched as this end delimiter token rather
			// than as a LineTerminator of the Default state.
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"\n"));
			scope.EndLexicalPatternGroup = patternGroup;
			
			// SingleLineCommentText
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.TokenMatch, "SingleLineCommentText", null);
			patternGroup.TokenId = ZenraraLanguageTokenId.SingleLineCommentText;
			// The body excludes \n so it stops just before the newline and leaves it for the end
			// delimiter.
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"[^\n]+"));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// Lexical state: MultiLineComment
			state = states["MultiLineComment"];
			// As in the single-line state, unmatched text inside the comment falls back to the
			// multi-line comment text token and the Comment classification.
			state.DefaultClassificationType = classificationTypeProvider.Comment;
			state.DefaultTokenId = ZenraraLanguageTokenId.MultiLineCommentText;
			state.DefaultTokenKey = "MultiLineCommentText";
			scope = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalScope();
			state.LexicalScopes.Add(scope);
			
			// MultiLineCommentStartDelimiter
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.Pattern, "MultiLineCommentStartDelimiter", null);
			patternGroup.TokenId = ZenraraLanguageTokenId.MultiLineCommentStartDelimiter;
			// A { anywhere in the Default state opens a multi-line comment; the Default state has
			// no separate brace token.
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"{"));
			scope.StartLexicalPatternGroup = patternGroup;
			
			// MultiLineCommentEndDelimiter
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.Pattern, "MultiLineCommentEndDelimiter", null);
			patternGroup.TokenId = ZenraraLanguageTokenId.MultiLineCommentEndDelimiter;
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"}"));
			scope.EndLexicalPatternGroup = patternGroup;
			
			// MultiLineCommentLineTerminator
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.TokenMatch, "MultiLineCommentLineTerminator", null);
			patternGroup.TokenId = ZenraraLanguageTokenId.MultiLineCommentLineTerminator;
			// Newlines inside the comment get their own token id, so a comment spanning three
			// lines yields text and line-terminator tokens in turn.
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"\n"));
			state.LexicalPatternGroups.Add(patternGroup);
			
			// MultiLineCommentText
			patternGroup = new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternGroup(global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPatternType.TokenMatch, "MultiLineCommentText", null);
			patternGroup.TokenId = ZenraraLanguageTokenId.MultiLineCommentText;
			// The body excludes only } and \n, so a nested { is plain text: in { a { b } c } the
			// comment ends at the } after b, and the rest is lexed in the Default state.
			patternGroup.Patterns.Add(new global::ActiproSoftware.Text.Lexing.Implementation.DynamicLexicalPattern(@"[^}\n]+"));
			state.LexicalPatternGroups.Add(patternGroup);
		}
	}
	
	// ZenraraLanguageLexicalStateId
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("LanguageDesigner", "18.1.672.0")]
	public class ZenraraLanguageLexicalStateId : global::ActiproSoftware.Text.Lexing.Implementation.LexicalStateIdProviderBase
	{
		/// <summary>
		/// Default carries no description attribute, so GetDescription falls back to the field name
		/// Default for id 1.
		/// </summary>
		public const int Default = 1;
		
		/// <summary>
		/// This is the private nested DescriptionAttribute declared at the end of this class, the
		/// type GetDescription searches for.
		/// </summary>
		[DescriptionAttribute("Single-Line comment")]
		public const int SingleLineComment = 2;
		
		[DescriptionAttribute("Multi-line comment")]
		public const int MultiLineComment = 3;
		
		public override int MinId
		{
			get { return 1; }
		}
		
		/// <summary>
		/// MaxId has to be raised together with any new state constant, or ContainsId rejects the
		/// new id.
		/// </summary>
		public override int MaxId
		{
			get { return 3; }
		}
		
		public override bool ContainsId(int id)
		{
			return (id >= this.MinId && id <= this.MaxId);
		}
		
		/// <summary>
		/// The public static fields are just the three constants, so properties such as MinId are
		/// never scanned; the reflection runs again on every call because the result is not cached.
		/// </summary>
		private static global::System.Reflection.FieldInfo[] GetFields()
		{
			return typeof(ZenraraLanguageLexicalStateId).GetFields(global::System.Reflection.BindingFlags.Public | global::System.Reflection.BindingFlags.Static);
		}
		
		public override string GetDescription(int id)
		{
			global::System.Reflection.FieldInfo[] fields = GetFields();
			for (int i = 0; i < fields.Length; i++)
			{
				global::System.Reflection.FieldInfo field = fields[i];
				// GetValue boxes the constant, and int.Equals(object) is true only for a boxed int
				// of the same value, so id 2 matches SingleLineComment.
				if (id.Equals(field.GetValue(null)))
				{
					// Example: id 3 finds MultiLineComment and returns Multi-line comment; a
					// constant without the attribute returns its field name instead.
					object descriptionAttribute = global::System.Linq.Enumerable.FirstOrDefault(field.GetCustomAttributes(typeof(DescriptionAttribute), false));
					if (object.ReferenceEquals(descriptionAttribute, null) == false)
						return ((DescriptionAttribute)descriptionAttribute).Description;
					else
						return field.Name;
				}
			}
			// An id with no matching constant, such as 0 or 4, yields null rather than an
			// exception.
			return null;
		}
		
		public override string GetKey(int id)
		{
			global::System.Reflection.FieldInfo[] fields = GetFields();
			for (int i = 0; i < fields.Length; i++)
			{
				global::System.Reflection.FieldInfo field = fields[i];
				if (id.Equals(field.GetValue(null)))
				{
					// GetKey ignores the attribute and returns the constant's name, for example
					// SingleLineComment for id 2.
					return field.Name;
				}
			}
			return null;
		}
		
		/// <summary>
		/// Being private, this attribute can only be applied and read within this class.
		/// </summary>
		private class DescriptionAttribute : global::System.Attribute
		{
			private string descriptionValue;
			
			public DescriptionAttribute(string descriptionValue)
			{
				this.descriptionValue = descriptionValue;
			}
			
			public string Description
			{
				get { return this.descriptionValue; }
			}
		}
	}
}
