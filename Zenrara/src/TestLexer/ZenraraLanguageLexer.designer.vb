Option Strict Off
Option Explicit On
Option Infer On
Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Lexing.Implementation

Namespace Zenrara.TestLexer
''' <summary>
''' Represents a generated lexer for the ZenraraLanguage language.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("LanguageDesigner", "18.1.672.0")>
Public Class ZenraraLanguageLexer
	Inherits DynamicLexer
	
	'''<summary>
	''' Initializes a new instance of the <see cref="ZenraraLanguageLexer"/> class.
	'''</summary>
	''' <param name="classificationTypeProvider">An instance of <see cref="IZenraraLanguageClassificationTypeProvider" />.</param>
	Public Sub New(classificationTypeProvider as IZenraraLanguageClassificationTypeProvider)
		If (classificationTypeProvider Is Nothing) Then Throw New ArgumentNullException("classificationTypeProvider")
		Dim ls As Utility.IKeyedObservableCollection(Of DynamicLexicalState) = Me.LexicalStates
		CType(Me.DefaultLexicalState, LexicalStateBase).Id = Zenrara.TestLexer.ZenraraLanguageLexicalStateId.Default
		ls.Add(New DynamicLexicalState(Zenrara.TestLexer.ZenraraLanguageLexicalStateId.SingleLineComment, "SingleLineComment"))
		ls.Add(New DynamicLexicalState(Zenrara.TestLexer.ZenraraLanguageLexicalStateId.MultiLineComment, "MultiLineComment"))
		
		' ----- State: Default (ZenraraLanguageLexicalStateId.Default)
		Dim state As DynamicLexicalState = ls("Default")
		state.ChildLexicalStates.Add(ls("SingleLineComment"))
		state.ChildLexicalStates.Add(ls("MultiLineComment"))
		
		' Pattern Group: WhiteSpace
		Dim lpg As DynamicLexicalPatternGroup = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.RegularExpression, "Whitespace", Nothing)
		lpg.TokenId = 1
		lpg.Patterns.Add(New DynamicLexicalPattern("[\s]+"))
		lpg.Patterns.Add(New DynamicLexicalPattern("\p{Zs}"))
		lpg.Patterns.Add(New DynamicLexicalPattern("[" & ChrW(9) & ChrW(11) & ChrW(12) & "]"))
		state.LexicalPatternGroups.Add(lpg)
		
		' Pattern Group: Break
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "Break", classificationTypeProvider.Delimiter)
		lpg.TokenId = 2
		lpg.Patterns.Add(New DynamicLexicalPattern("break"))
		state.LexicalPatternGroups.Add(lpg)
		
		' Pattern Group: Case
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "Case", classificationTypeProvider.Delimiter)
		lpg.TokenId = 3
		lpg.Patterns.Add(New DynamicLexicalPattern("case"))
		state.LexicalPatternGroups.Add(lpg)
		
		' Pattern Group: In
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "In", classificationTypeProvider.Delimiter)
		lpg.TokenId = 4
		lpg.Patterns.Add(New DynamicLexicalPattern("in"))
		state.LexicalPatternGroups.Add(lpg)
		
		' Pattern Group: Select
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "Select", classificationTypeProvider.Delimiter)
		lpg.TokenId = 5
		lpg.Patterns.Add(New DynamicLexicalPattern("select"))
		state.LexicalPatternGroups.Add(lpg)
		
		' Pattern Group: LParen
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "LParen", classificationTypeProvider.Delimiter)
		lpg.TokenId = 6
		lpg.Patterns.Add(New DynamicLexicalPattern("\("))
		state.LexicalPatternGroups.Add(lpg)
		
		' Pattern Group: RParen
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "RParen", classificationTypeProvider.Delimiter)
		lpg.TokenId = 7
		lpg.Patterns.Add(New DynamicLexicalPattern("\)"))
		state.LexicalPatternGroups.Add(lpg)
		
		' Pattern Group: Identifier
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.RegularExpression, "Identifier", classificationTypeProvider.Identifier)
		lpg.TokenId = 8
		lpg.CaseSensitivity = CaseSensitivity.Insensitive
		lpg.Patterns.Add(New DynamicLexicalPattern("(\w|_)[\w\d_]*"))
		state.LexicalPatternGroups.Add(lpg)
		
		' Pattern Group: Operator
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "Operator", classificationTypeProvider.Operator)
		lpg.TokenId = 9
		lpg.Patterns.Add(New DynamicLexicalPattern("=="))
		state.LexicalPatternGroups.Add(lpg)
		
		' Pattern Group: Number
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.RegularExpression, "Number", classificationTypeProvider.Number)
		lpg.TokenId = 10
		lpg.LookAheadPattern = "[^a-z\d]|$"
		lpg.Patterns.Add(New DynamicLexicalPattern("-[0-9][0-9]*|[0-9][0-9]*"))
		lpg.Patterns.Add(New DynamicLexicalPattern("-0x[0-9a-f]+|0x[0-9a-f]+"))
		lpg.Patterns.Add(New DynamicLexicalPattern("-[0-9][0-9]*\.[0-9]+|[0-9][0-9]*\.[0-9]+"))
		state.LexicalPatternGroups.Add(lpg)
		
		' Pattern Group: Whitespace
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.RegularExpression, "Whitespace", classificationTypeProvider.Number)
		lpg.TokenId = 11
		lpg.LookAheadPattern = "[^a-z\d]|$"
		lpg.Patterns.Add(New DynamicLexicalPattern("-[0-9][0-9]*|[0-9][0-9]*"))
		state.LexicalPatternGroups.Add(lpg)
		
		' Pattern Group: Comma
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "Comma", classificationTypeProvider.Delimiter)
		lpg.TokenId = 12
		lpg.Patterns.Add(New DynamicLexicalPattern(","))
		state.LexicalPatternGroups.Add(lpg)
		
		' Pattern Group: DoblePoint
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "DoblePoint", classificationTypeProvider.Delimiter)
		lpg.TokenId = 13
		lpg.Patterns.Add(New DynamicLexicalPattern(";;"))
		state.LexicalPatternGroups.Add(lpg)
		
		' Pattern Group: Not
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "Not", classificationTypeProvider.Operator)
		lpg.TokenId = 14
		lpg.Patterns.Add(New DynamicLexicalPattern("="))
		state.LexicalPatternGroups.Add(lpg)
		
		' Pattern Group: Greater
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "Greater", classificationTypeProvider.Operator)
		lpg.TokenId = 15
		lpg.Patterns.Add(New DynamicLexicalPattern(">"))
		state.LexicalPatternGroups.Add(lpg)
		
		' Pattern Group: Less
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "Less", classificationTypeProvider.Operator)
		lpg.TokenId = 16
		lpg.Patterns.Add(New DynamicLexicalPattern("<"))
		state.LexicalPatternGroups.Add(lpg)
		
		' ----- State: SingleLineComment (ZenraraLanguageLexicalStateId.SingleLineComment)
		state = ls("SingleLineComment")
		state.DefaultClassificationType = classificationTypeProvider.Comment
		CType(state, LexicalStateBase).DefaultTokenId = 17
		CType(state, LexicalStateBase).DefaultTokenKey = "SingleLineComment"
		
		' SingleLineComment Lexical Scope Group
		Dim lsg As DynamicLexicalScope = New DynamicLexicalScope
		state.LexicalScopes.Add(lsg)
		
		' --- Start definition: /#
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "SingleLineCommentStartDelimiterDefinition", Nothing)
		lpg.TokenId = 18
		lpg.Patterns.Add(New DynamicLexicalPattern("/#"))
		lsg.StartLexicalPatternGroup = lpg
		' --- End definition
		
		' --- Start definition: #/
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.RegularExpression, "SingleLineCommentEndDelimiterDefinition", Nothing)
		lpg.TokenId = 19
		lpg.Patterns.Add(New DynamicLexicalPattern("#/"))
		lsg.EndLexicalPatternGroup = lpg
		' --- End definition
		
		' --- Start Delimited token pattern group ---
		' Pattern Group: SingleLineComment
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.RegularExpression, "SingleLineComment", Nothing)
		lpg.TokenId = 17
		lpg.Patterns.Add(New DynamicLexicalPattern("[^\r\n\f]+"))
		state.LexicalPatternGroups.Add(lpg)
		
		' --- End delimited token pattern group ---
		
		' ----- State: MultiLineComment (ZenraraLanguageLexicalStateId.MultiLineComment)
		state = ls("MultiLineComment")
		state.DefaultClassificationType = classificationTypeProvider.Comment
		CType(state, LexicalStateBase).DefaultTokenId = 20
		CType(state, LexicalStateBase).DefaultTokenKey = "MultiLineComment"
		
		' MultiLineComment Lexical Scope Group
		lsg = New DynamicLexicalScope
		state.LexicalScopes.Add(lsg)
		
		' --- Start definition: /*
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "MultiLineCommentStartDelimiterDefinition", Nothing)
		lpg.TokenId = 21
		lpg.Patterns.Add(New DynamicLexicalPattern("/\*"))
		lsg.StartLexicalPatternGroup = lpg
		' --- End definition
		
		' --- Start definition: */
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.Explicit, "MultiLineCommentEndDelimiterDefinition", Nothing)
		lpg.TokenId = 22
		lpg.Patterns.Add(New DynamicLexicalPattern("\*/"))
		lsg.EndLexicalPatternGroup = lpg
		' --- End definition
		
		' Pattern Group: MultiLineCommentEscapedEndDelimiterDefinition
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.RegularExpression, "MultiLineCommentEscapedEndDelimiterDefinition", Nothing)
		lpg.TokenId = 23
		lpg.Patterns.Add(New DynamicLexicalPattern("#/"))
		state.LexicalPatternGroups.Add(lpg)
		
		' --- Start Delimited token pattern group ---
		' Pattern Group: MultiLineComment
		lpg = New DynamicLexicalPatternGroup(DynamicLexicalPatternType.RegularExpression, "MultiLineComment", Nothing)
		lpg.TokenId = 20
		lpg.Patterns.Add(New DynamicLexicalPattern("[^\*]+"))
		state.LexicalPatternGroups.Add(lpg)
		
		' --- End delimited token pattern group ---
		
	End Sub
	
End Class

''' <summary>
''' An ordered enumeration of all the built-in lexical state IDs for the ZenraraLanguage language.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("LanguageDesigner", "18.1.672.0")>
Public Class ZenraraLanguageLexicalStateId
	Inherits LexicalStateIdProviderBase
	
	Private Class DescriptionAttribute
		Inherits Attribute
		Private descriptionValue As String
		Public Sub New(description As String)
			descriptionValue = description
		End Sub
		Public ReadOnly Property [Description]() As String
			Get
				Return Me.descriptionValue
			End Get
		End Property
	End Class

''' <summary>
''' A lexical state built into the dynamic lexer.
''' </summary>
Public Const [Default] As Integer = 1

	''' <summary>
	''' Single-Line comment
	'''</summary>
	<Description("Single-Line comment")> _
	Public Const SingleLineComment As Integer = 2

	''' <summary>
	''' Multi-line comment
	'''</summary>
	<Description("Multi-line comment")> _
	Public Const MultiLineComment As Integer = 3

''' <summary>
'''Initializes a new instance of the <see cref="ZenraraLanguageLexicalStateId" /> class.
'''</summary>
Public Sub New()
End Sub ' New

Public Overrides ReadOnly Property MinId() As Integer
	Get
		Return Zenrara.TestLexer.ZenraraLanguageLexicalStateId.Default
	End Get
End Property

Public Overrides ReadOnly Property MaxId() As Integer
	Get
		Return Zenrara.TestLexer.ZenraraLanguageLexicalStateId.MultiLineComment
	End Get
End Property

Public Overrides Function ContainsId(id As Integer) As Boolean
	Return (id >= MinId AndAlso id <= MaxId)
End Function

Private Shared Function GetPublicFields() As System.Reflection.FieldInfo()
	Return GetType(Zenrara.TestLexer.ZenraraLanguageLexicalStateId).GetFields(System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public)
End Function

Public Overrides Function GetDescription(id As Integer) As String
	For Each fi As System.Reflection.FieldInfo In GetPublicFields()
		If (id.Equals(fi.GetValue(Nothing))) Then
			Dim d As DescriptionAttribute = TryCast(fi.GetCustomAttributes(GetType(DescriptionAttribute), False).FirstOrDefault(), DescriptionAttribute)
			If (d Is Nothing) Then
				Return fi.Name
			Else
				Return d.Description
			End If

		End If

	Next

	Return Nothing
End Function

Public Overrides Function GetKey(id As Integer) As String
	For Each fi As System.Reflection.FieldInfo In GetPublicFields()
		If (id.Equals(fi.GetValue(Nothing))) Then Return fi.Name
	Next

	Return Nothing
End Function

End Class
End Namespace
