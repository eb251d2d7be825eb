Option Strict On
Option Explicit On

Imports System
Imports System.CodeDom.Compiler
Imports System.Linq
Imports ActiproSoftware.Text.Implementation
Imports ActiproSoftware.Text.Lexing.Implementation

Namespace Zenrara.TestLexer
''' <summary>
''' Represents token identifiers for the <c>ZenraraLanguage</c> language.
''' </summary>
<GeneratedCodeAttribute("LanguageDesigner", "18.1.672.0")> _
Public Class ZenraraLanguageTokenId
    Inherits TokenIdProviderBase

    ''' <summary>
    ''' The identifier for the "Whitespace" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const Whitespace As Integer = 1

    ''' <summary>
    ''' The identifier for the "Asterisk" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const Asterisk As Integer = 2

    ''' <summary>
    ''' The identifier for the "Line Terminator" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const LineTerminator As Integer = 3

    ''' <summary>
    ''' The identifier for the "Comma" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const Comma As Integer = 4

    ''' <summary>
    ''' The identifier for the "Semicolon" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const SemiColon As Integer = 5

    ''' <summary>
    ''' The identifier for the "Open Parenthesis" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const OpenParenthesis As Integer = 6

    ''' <summary>
    ''' The identifier for the "Close Parenthesis" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const CloseParenthesis As Integer = 7

    ''' <summary>
    ''' The identifier for the "Identifier" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const Identifier As Integer = 8

    ''' <summary>
    ''' The identifier for the "Covariance" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const Covariance As Integer = 9

    ''' <summary>
    ''' The identifier for the "Real Number" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const RealNumber As Integer = 10

    ''' <summary>
    ''' The identifier for the "Integer Number" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const IntegerNumber As Integer = 11

    ''' <summary>
    ''' The identifier for the "Variance And Error Mean" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const AColon As Integer = 12

    ''' <summary>
    ''' The identifier for the "Unidentified or Mean" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const AQuestionMark As Integer = 13

    ''' <summary>
    ''' The identifier for the "Addition" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const Addition As Integer = 14

    ''' <summary>
    ''' The identifier for the "Assignment Value" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const Assignment As Integer = 15

    ''' <summary>
    ''' The identifier for the "Dependency" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const Dependency As Integer = 16

    ''' <summary>
    ''' The identifier for the "Single-Line Comment Text" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const SingleLineCommentText As Integer = 17

    ''' <summary>
    ''' The identifier for the "Single-Line Comment Start Delimiter" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const SingleLineCommentStartDelimiter As Integer = 18

    ''' <summary>
    ''' The identifier for the "Single-Line Comment End Delimiter" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const SingleLineCommentEndDelimiter As Integer = 19

    ''' <summary>
    ''' The identifier for the "Multi-Line Comment Text" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const MultiLineCommentText As Integer = 20

    ''' <summary>
    ''' The identifier for the "Multi-Line Comment Start Delimiter" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const MultiLineCommentStartDelimiter As Integer = 21

    ''' <summary>
    ''' The identifier for the "Multi-Line Comment End Delimiter" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const MultiLineCommentEndDelimiter As Integer = 22

    ''' <summary>
    ''' The identifier for the "Multi-Line Comment Line Terminator" token.  This identifier is a constant value from which never varies.
    ''' </summary>
    Public Const MultiLineCommentLineTerminator As Integer = 23

    ''' <summary>
    ''' Gets the minimum token identifier.
    ''' </summary>
    ''' <value>
    ''' The minimum token identifier.
    ''' </value>
    Public Overrides ReadOnly Property MinId() As Integer
        Get
            ' The lowest constant, 1. ContainsId treats every value from here up to MaxId as
            ' valid, so the identifiers must stay contiguous with no gaps.
            Return ZenraraLanguageTokenId.Whitespace
        End Get
    End Property

    ''' <summary>
    ''' Gets the maximum token identifier.
    ''' </summary>
    ''' <value>
    ''' The maximum token identifier.
    ''' </value>
    Public Overrides ReadOnly Property MaxId() As Integer
        Get
            ' The highest constant, 23. A token added after it is rejected by ContainsId until
            ' this property returns the new last constant.
            Return ZenraraLanguageTokenId.MultiLineCommentLineTerminator
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether the specified <paramref name="id"/> is contained in the set.
    ''' </summary>
    ''' <param name="id">The identifier to check.</param>
    ''' <returns>
    ''' <c>True</c> if the specified <paramref name="id"/> is contained in the set; otherwise, <c>False</c>.
    ''' </returns>
    Public Overrides Function ContainsId(ByVal id As Integer) As Boolean
        ' Range test only, so it relies on every value from 1 through 23 being assigned; 0 and 24
        ' give False.
        Return id >= MinId AndAlso id <= MaxId
    End Function

    ''' <summary>
    ''' Returns the public shared fields that hold the token identifiers.
    ''' </summary>
    Private Shared Function GetTokenFields() As Reflection.FieldInfo()
        ' Const members are static public fields, so this yields all 23 token constants; any other
        ' public shared field added to this class would also be scanned by GetDescription and
        ' GetKey.
        Return GetType(ZenraraLanguageTokenId).GetFields(Reflection.BindingFlags.[Static] Or Reflection.BindingFlags.[Public])
    End Function

    ''' <summary>
    ''' Returns the description for the token with the specified identifier.
    ''' </summary>
    ''' <param name="id">A token identifier.</param>
    ''' <returns>
    ''' A string containing the description.
    ''' </returns>
    Public Overrides Function GetDescription(ByVal id As Integer) As String
        ' Reflection runs on every call and the scan is linear, so the cost grows with the number
        ' of constants.
        For Each field As Reflection.FieldInfo In GetTokenFields()
            ' GetValue returns a boxed Integer, and Integer.Equals matches only a boxed Integer of
            ' the same value, so fields of any other type never match.
            If id.Equals(field.GetValue(Nothing)) Then
                ' A description attribute on the field takes precedence over the field name.
                Dim tokenAttribute As TokenDescriptionAttribute = TryCast(field.GetCustomAttributes(GetType(TokenDescriptionAttribute), False).FirstOrDefault, TokenDescriptionAttribute)
                If tokenAttribute IsNot Nothing Then
                    Return tokenAttribute.Description
                End If
                ' Without an attribute the field name is used, for example 10 gives "RealNumber".
                Return field.Name
            End If
        Next
        ' An identifier with no matching constant, such as 0 or 24, gives Nothing rather than an
        ' exception.
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the key for the token with the specified identifier.
    ''' </summary>
    ''' <param name="id">A token identifier.</param>
    ''' <returns>
    ''' A string containing the key.
    ''' </returns>
    Public Overrides Function GetKey(ByVal id As Integer) As String
        For Each field As Reflection.FieldInfo In GetTokenFields()
            If id.Equals(field.GetValue(Nothing)) Then
                ' The key is always the constant's name, for example 12 gives "AColon".
                Return field.Name
            End If
        Next
        ' Unknown identifiers give Nothing here as well.
        Return Nothing
    End Function

    ''' <summary>
    ''' Gets a value indicating if the specified identifier matches or is a parent of a comment token.
    ''' </summary>
    ''' <param name="id">The identifier to check.</param>
    ''' <returns>
    ''' <c>True</c> if the specified identifier matches or is a parent of an comment token; otherwise, <c>False</c>.
    ''' </returns>
    Public Shared Function IsCommentClassificationType(ByVal id As Integer) As Boolean
        ' Only the two comment text tokens, 17 and 20, count; the comment delimiters 18, 19, 21
        ' and 22 and the line terminator 23 give False.
        Return (id = ZenraraLanguageTokenId.SingleLineCommentText OrElse id = ZenraraLanguageTokenId.MultiLineCommentText)
    End Function

    ''' <summary>
    ''' Gets a value indicating if the specified identifier matches or is a parent of a delimiter token.
    ''' </summary>
    ''' <param name="id">The identifier to check.</param>
    ''' <returns>
    ''' <c>True</c> if the specified identifier matches or is a parent of an delimiter token; otherwise, <c>False</c>.
    ''' </returns>
    Public Shared Function IsDelimiterClassificationType(ByVal id As Integer) As Boolean
        ' Depends on declaration order: 2 through 7 covers Asterisk to CloseParenthesis,
        ' LineTerminator included, and 12 through 13 covers AColon and AQuestionMark. Renumbering
        ' a constant changes its classification.
        Return ((id >= ZenraraLanguageTokenId.Asterisk AndAlso id <= ZenraraLanguageTokenId.CloseParenthesis) OrElse (id >= ZenraraLanguageTokenId.AColon AndAlso id <= ZenraraLanguageTokenId.AQuestionMark))
    End Function

    ''' <summary>
    ''' Gets a value indicating if the specified identifier matches or is a parent of a identifier token.
    ''' </summary>
    ''' <param name="id">The identifier to check.</param>
    ''' <returns>
    ''' <c>True</c> if the specified identifier matches or is a parent of an identifier token; otherwise, <c>False</c>.
    ''' </returns>
    Public Shared Function IsIdentifierClassificationType(ByVal id As Integer) As Boolean
        ' Only 8 matches; Whitespace (1) falls in none of these classification tests.
        Return (id = ZenraraLanguageTokenId.Identifier)
    End Function

    ''' <summary>
    ''' Gets a value indicating if the specified identifier matches or is a parent of a number token.
    ''' </summary>
    ''' <param name="id">The identifier to check.</param>
    ''' <returns>
    ''' <c>True</c> if the specified identifier matches or is a parent of an number token; otherwise, <c>False</c>.
    ''' </returns>
    Public Shared Function IsNumberClassificationType(ByVal id As Integer) As Boolean
        ' Range 10 to 11, RealNumber and IntegerNumber; a constant inserted between them would
        ' also be classed as a number.
        Return ((id >= ZenraraLanguageTokenId.RealNumber AndAlso id <= ZenraraLanguageTokenId.IntegerNumber))
    End Function

    ''' <summary>
    ''' Gets a value indicating if the specified identifier matches or is a parent of a operator token.
    ''' </summary>
    ''' <param name="id">The identifier to check.</param>
    ''' <returns>
    ''' <c>True</c> if the specified identifier matches or is a parent of an operator token; otherwise, <c>False</c>.
    ''' </returns>
    Public Shared Function IsOperatorClassificationType(ByVal id As Integer) As Boolean
        ' Covariance (9) is not adjacent to the other operators, so it is tested on its own; 14
        ' through 16 covers Addition, Assignment and Dependency.
        Return (id = ZenraraLanguageTokenId.Covariance OrElse (id >= ZenraraLanguageTokenId.Addition AndAlso id <= ZenraraLanguageTokenId.Dependency))
    End Function

    ''' <summary>
    ''' Holds the description of a token identifier.
    ''' </summary>
    Private Class TokenDescriptionAttribute
        Inherits Attribute

        Private descriptionValue As String

        ''' <summary>
        ''' Initializes a new instance of the <see cref="TokenDescriptionAttribute"/> class.
        ''' </summary>
        ''' <param name="text">The description.</param>
        Public Sub New(ByVal text As String)
            ' Stored once; the class exposes no setter, so the description cannot change after
            ' construction.
            descriptionValue = text
        End Sub

        ''' <summary>
        ''' Gets the description.
        ''' </summary>
        Public ReadOnly Property Description() As String
            Get
                Return descriptionValue
            End Get
        End Property
    End Class
End Class
End Namespace
