/*
 * Numbers the lexer's token kinds from 1 to 23 and maps an id back to its constant's name through
 * reflection, in the same way as the lexical state id class. The static classification helpers
 * sort ids into comment, delimiter, identifier, number and operator kinds using equality tests and
 * contiguous ranges, matching the classification types the lexer assigns to each group.
 */
namespace TestLexer
{
	using System;
	
	// ZenraraLanguageTokenId
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("LanguageDesigner", "18.1.672.0")]
	public class ZenraraLanguageTokenId : global::ActiproSoftware.Text.Lexing.Implementation.TokenIdProviderBase
	{
		public const int Whitespace = 1;
		
		public const int Asterisk = 2;
		
		public const int LineTerminator = 3;
		
		public const int Comma = 4;
		
		public const int SemiColon = 5;
		
		public const int OpenParenthesis = 6;
		
		public const int CloseParenthesis = 7;
		
		public const int Identifier = 8;
		
		public const int Covariance = 9;
		
		public const int RealNumber = 10;
		
		public const int IntegerNumber = 11;
		
		public const int AColon = 12;
		
		public const int AQuestionMark = 13;
		
		public const int Addition = 14;
		
		public const int Assignment = 15;
		
		public const int Dependency = 16;
		
		public const int SingleLineCommentText = 17;
		
		public const int SingleLineCommentStartDelimiter = 18;
		
		public const int SingleLineCommentEndDelimiter = 19;
		
		public const int MultiLineCommentText = 20;
		
		public const int MultiLineCommentStartDelimiter = 21;
		
		public const int MultiLineCommentEndDelimiter = 22;
		
		public const int MultiLineCommentLineTerminator = 23;
		
		public override int MinId
		{
			get { return 1; }
		}
		
		public override int MaxId
		{
			// MaxId must be raised whenever a constant is added, or ContainsId rejects the new id.
			get { return 23; }
		}
		
		public override bool ContainsId(int id)
		{
			return (id >= this.MinId && id <= this.MaxId);
		}
		
		private static global::System.Reflection.FieldInfo[] GetFields()
		{
			return typeof(ZenraraLanguageTokenId).GetFields(global::System.Reflection.BindingFlags.Public | global::System.Reflection.BindingFlags.Static);
		}
		
		/// <summary>
		/// No constant in this class carries a DescriptionAttribute, so this returns the field
		/// name, for example Comma for 4, or null for an unknown id such as 24.
		/// </summary>
		public override string GetDescription(int id)
		{
			global::System.Reflection.FieldInfo[] fields = GetFields();
			for (int i = 0; i < fields.Length; i++)
			{
				global::System.Reflection.FieldInfo field = fields[i];
				if (id.Equals(field.GetValue(null)))
				{
					object descriptionAttribute = global::System.Linq.Enumerable.FirstOrDefault(field.GetCustomAttributes(typeof(DescriptionAttribute), false));
					if (object.ReferenceEquals(descriptionAttribute, null) == false)
						return ((DescriptionAttribute)descriptionAttribute).Description;
					else
						return field.Name;
				}
			}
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
					return field.Name;
				}
			}
			return null;
		}
		
		/// <summary>
		/// Only the two comment body ids count; the comment delimiter and line-terminator tokens,
		/// ids 18, 19 and 21 to 23, return false here.
		/// </summary>
		public static bool IsCommentClassificationType(int id)
		{
			return ((id == SingleLineCommentText) 
						|| (id == MultiLineCommentText));
		}
		
		/// <summary>
		/// The ranges rely on declaration order: 2 to 7 covers Asterisk through CloseParenthesis,
		/// LineTerminator included, and 12 to 13 covers AColon and AQuestionMark, so a constant
		/// inserted inside either range would count as a delimiter.
		/// </summary>
		public static bool IsDelimiterClassificationType(int id)
		{
			return (((id >= Asterisk) 
						&& (id <= CloseParenthesis)) 
						|| ((id >= AColon) 
						&& (id <= AQuestionMark)));
		}
		
		public static bool IsIdentifierClassificationType(int id)
		{
			return (id == Identifier);
		}
		
		public static bool IsNumberClassificationType(int id)
		{
			// The range 10 to 11 is exactly RealNumber and IntegerNumber.
			return ((id >= RealNumber) 
						&& (id <= IntegerNumber));
		}
		
		public static bool IsOperatorClassificationType(int id)
		{
			// Covariance is 9, and the range 14 to 16 covers Addition, Assignment and Dependency.
			return ((id == Covariance) 
						|| ((id >= Addition) 
						&& (id <= Dependency)));
		}
		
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
